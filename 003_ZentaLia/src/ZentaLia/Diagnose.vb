' Runs a one-pass consistency check for a single router connection. It first repairs the in-memory
' user records in UsersArray that are linked to that connection. It then reads firewall filter,
' address-list, mangle, NAT and ARP entries and queues removal commands for duplicates. Go is the
' class's only method; it needs MTikObjects set beforehand and works directly on shared state
' (UsersArray, MyParams, BreakSyncOneTime2) rather than returning a result. Router removals are
' not sent here but appended to MTikObjects.DelayedActions, while MTik2 is used for the print
' reads and is closed at label 100, where every early jump also lands.
Imports System.Threading
Imports System.Text
Namespace ZentaLia
Class Diagnose
    ''' <summary>
    ''' Router connection whose users and rules are checked; Go does nothing while it is Nothing,
    ''' and uses its MyConnection, MTik2 client, AddressListsGlobalData and DelayedActions queue.
    ''' </summary>
    Public MTikObjects As MikroTikObjects
    Public Property NeedReDiagnose As Boolean
    ''' <summary>
    ''' Stages run in a fixed order: services, IPs and logins per user, then contracts, MAC
    ''' conflicts and IP conflicts, then router-side duplicates in filter, address-list, mangle, NAT
    ''' and ARP. An exception is logged in the Catch and skips everything after it, including the
    ''' Close at label 100.
    ''' </summary>
    Sub Go()
        If IsNothing(MTikObjects) Then Exit Sub
        ' Fixed pause of 1777 ms before any shared data is read.
        Thread.Sleep(1777)
        Try
            Dim start As Date = Now
            Dim sted As Double
            MTikObjects.MyConnection.NeedToCleanQueueTree = True
            FullLog(MTikObjects.MyConnection.IP & ":" & MTikObjects.MyConnection.Port & "  --  Diagnose start!")
            For y = 0 To UsersArray.Count - 1
                ' Drops services that share a DstGUID with another service of the same user,
                ' scanning from the end; e.g. DstGUIDs A, B, A leave A, B, because the copy at
                ' index 2 is removed when compared with index 0.
                For y2 = UsersArray(y).Billing.CurServices.Count - 1 To 0 Step -1
                    For y3 = UsersArray(y).Billing.CurServices.Count - 1 To 0 Step -1
                        If (y2 <> y3) Then
                            If UsersArray(y).Billing.CurServices(y2).DstGUID = UsersArray(y).Billing.CurServices(y3).DstGUID Then
                                UsersArray(y).Billing.CurServices.RemoveAt(y2)
                                ' After removing the last item, y2 would point past the end, so it
                                ' is pulled back to the new last index for the remaining y3
                                ' comparisons.
                                If y2 >= UsersArray(y).Billing.CurServices.Count Then y2 = y2 - 1
                            End If
                        End If
                    Next
                Next
                ' Everything inside this block runs only for users that LinkedToTik3 ties to this
                ' connection.
                If UsersArray(y).Billing.LinkedToTik3(MTikObjects.MyConnection, False) Then
                    ' For each entry with a nonzero IP_INT, every other entry of the same user
                    ' with the same IP_INT gets an empty IP string.
                    For hjux = 0 To UsersArray(y).Autorize.IP_MAC.Count - 1
                        If UsersArray(y).Autorize.IP_MAC(hjux).IP_INT <> 0 Then
                            For hjux2 = 0 To UsersArray(y).Autorize.IP_MAC.Count - 1
                                If hjux <> hjux2 Then
                                    If UsersArray(y).Autorize.IP_MAC(hjux).IP_INT = UsersArray(y).Autorize.IP_MAC(hjux2).IP_INT Then
                                        UsersArray(y).Autorize.IP_MAC(hjux2).IP = ""
                                    End If
                                End If
                            Next
                        End If
                    Next


                    ' Only additional logins of at least 3 characters join the main login in this
                    ' check; IP_MAC entry 0 is never read for an additional login.
                    Dim lgns As New List(Of String)
                    Dim lgnPos As New List(Of Integer)
                    lgns.Add(UsersArray(y).Autorize.Login) 'add main lgn 4 processing
                    lgnPos.Add(0)
                    For n = 1 To UsersArray(y).Autorize.IP_MAC.Count - 1
                        If UsersArray(y).Autorize.IP_MAC(n).AdditionalCrendential.Login.Length >= 3 Then
                            lgns.Add(UsersArray(y).Autorize.IP_MAC(n).AdditionalCrendential.Login)
                            lgnPos.Add(n)
                        End If
                    Next

                    ' Index 0 stands for the main login; higher values are mapped through lgnPos
                    ' to positions in IP_MAC.
                    Dim index As Integer = 0
                    For Each lgn In lgns
                        ' Looks up which user owns this login; any result not at position y falls
                        ' through to the rename, including no match when UsersArray holds no
                        ' Nothing entry, since IndexOf then gives -1.
                        Dim usrz As User = FindIndexCore.FindUSRindex5(lgn, MTikObjects, False, 0, -1)
                        If UsersArray.IndexOf(usrz) = y Then GoTo SameUser
OtherUser:              ' проукзывае на другого юзера - меняем логин
                        Dim curlogin As String = ""
                        Dim changedlogin As String = ""
                        ' A clash on the main login renames it to a 6-character random string,
                        ' while an additional login gets MyParams.LoginLenght characters; both
                        ' draw on MyParams.CharsToLogin.
                        If index = 0 Then
                            curlogin = UsersArray(y).Autorize.Login
                            changedlogin = GetRandomString(6, MyParams.CharsToLogin)
                            UsersArray(y).Autorize.Login = changedlogin
                        Else
                            curlogin = UsersArray(y).Autorize.IP_MAC(lgnPos(index)).AdditionalCrendential.Login
                            changedlogin = GetRandomString(MyParams.LoginLenght, MyParams.CharsToLogin)
                            UsersArray(y).Autorize.IP_MAC(lgnPos(index)).AdditionalCrendential.Login = changedlogin
                        End If

                        ' The old and new login are logged together with the connection address.
                        WriteToLog2("[" & MTikObjects.MyConnection.IP & ":" & MTikObjects.MyConnection.Port & "] - " & Strings(151) & " '" & curlogin & "' " & Strings(152) & " '" & changedlogin & "'")
                        GoTo NextLogin

SameUser:               ' проукзывае на этого юзера - завершаем обработку
                        ' Second lookup with the third argument True, because only a user found at
                        ' position y reaches this label, so IndexOf(usrz) + 1 is at least 1; if
                        ' this lookup points to another user, the login is renamed after all.
                        usrz = FindIndexCore.FindUSRindex5(lgn, MTikObjects, UsersArray.IndexOf(usrz) + 1 <> 0, 0, -1)
                        If UsersArray.IndexOf(usrz) <> y Then GoTo OtherUser
NextLogin:
                        index += 1
                    Next
                End If
            Next
            ' MyLastTick is set to Now after this stage and again per user in the IP stage and per
            ' entry in the router stages.
            MTikObjects.MTik2.MyLastTick = Now

            ' Gives each linked user with an empty _Contract the result of
            ' GetFirstFreeContract(True, 0); the 1 ms sleep at y = 0, 100, 200 and so on yields
            ' the thread during long lists.
            For y = 0 To UsersArray.Count - 1
                If UsersArray(y).Billing.LinkedToTik3(MTikObjects.MyConnection, False) Then
                    If UsersArray(y).PersonalInfo._Contract.Length = 0 Then
                        UsersArray(y).PersonalInfo.Contract = GetFirstFreeContract(True, 0)
                    End If
                End If
                If y Mod 100 = 0 Then Thread.Sleep(1)
            Next
            ' MAC conflicts: only linked users whose tariff is not archived take part on either
            ' side, and only MACs longer than 7 characters are compared.
            For y = UsersArray.Count - 1 To 0 Step -1
                If Not (UsersArray(y).Billing.LinkedToTik3(MTikObjects.MyConnection, False) = False Or UsersArray(y).Billing.Tarif.Archive) Then
                    For y2 = 0 To UsersArray(y).Autorize.IP_MAC.Count - 1
                        If UsersArray(y).Autorize.IP_MAC(y2).MAC.Length > 7 And UsersArray(y).Billing.Tarif.Archive = False Then
                            ' Because y starts at the last user, the user with the highest index
                            ' keeps its MAC first while matching MACs in every other qualifying
                            ' user are cleared through SetMac, each clearing logged with the MAC
                            ' and both client names.
                            For u = UsersArray.Count - 1 To 0 Step -1
                                If UsersArray(u).Billing.LinkedToTik3(MTikObjects.MyConnection, False) = False Or UsersArray(u).Billing.Tarif.Archive Then Continue For
                                For u2 = 0 To UsersArray(u).Autorize.IP_MAC.Count - 1
                                    If y <> u Then
                                        If UsersArray(u).Autorize.IP_MAC(u2).MAC.Length > 7 Then
                                            If UsersArray(u).Autorize.IP_MAC(u2).MAC = UsersArray(y).Autorize.IP_MAC(y2).MAC Then
                                                UsersArray(u).Autorize.SetMac("", u2)
                                                WriteToLog2("[" & MTikObjects.MyConnection.IP & ":" & MTikObjects.MyConnection.Port & "] - " & String.Format(Strings(153), UsersArray(y).Autorize.IP_MAC(y2).MAC, UsersArray(u).Autorize.Client, UsersArray(y).Autorize.Client))
                                            End If

                                        End If
                                    End If
                                Next
                            Next
                        End If
                    Next
                End If
                If y Mod 100 = 0 Then Thread.Sleep(5)
            Next
            'check users with same ip
            'check double IPs
            For y = UsersArray.Count - 1 To 0 Step -1
                ' IP conflicts: each linked user's IP_MAC entries are walked from the end so
                ' RemoveAt on the current entry leaves the unvisited lower indices in place.
                Dim curusr As User = UsersArray(y)
                If curusr.Billing.LinkedToTik3(MTikObjects.MyConnection, False) Then

                    For ipm = curusr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim cip As Settings.IP_MAC_Info = curusr.Autorize.IP_MAC(ipm)
                        ' An entry with neither IP nor MAC is dropped unless it is the user's only
                        ' one.
                        If cip.IP.Length = 0 And cip.MAC.Length = 0 And curusr.Autorize.IP_MAC.Count > 1 Then
                            curusr.Autorize.IP_MAC.RemoveAt(ipm)
                            Continue For
                        End If
                        If cip.IP.Length < 7 Then Continue For
                        Dim userZ As List(Of User)
                        ' A value with a slash is expanded by GetIpList and searched with
                        ' FindUsersFromIP4; otherwise FindUsersFromIP3 searches the single
                        ' address.
                        If cip.IP.Contains("/") Then
                            userZ = FindIndexCore.FindUsersFromIP4(GetIpList(cip.IP), MTikObjects, -1)
                        Else
                            userZ = FindIndexCore.FindUsersFromIP3(cip.IP, MTikObjects, -1)
                        End If
                        For Each usrZ2 In userZ
                            If usrZ2.Autorize.ShortGUID <> curusr.Autorize.ShortGUID Then 'сравниваем двух разных юзеров
                                ' Exactly one of the two users is DialIn: the entry is moved to an
                                ' address from GetFirstFreeIP, using the other user's tariff pool
                                ' when that tariff has a name and pool 0 otherwise.
                                If (usrZ2.Autorize.DialIn Or curusr.Autorize.DialIn) And Not (usrZ2.Autorize.DialIn And curusr.Autorize.DialIn) Then
                                    ' что-то не так. у одного dial=1, у другого - 0
                                    ' меняем этот ип встатике у него или присвоиваем новый у диалера
                                    Dim PlToLoad As Long = 0
                                    If usrZ2.Billing.Tarif.Name.Length > 0 Then PlToLoad = usrZ2.Billing.Tarif.LinkedPoolGUID2

                                    Dim Ip As String = GetFirstFreeIP(False, PlToLoad, 0, MyParams.MTikObjects.IndexOf(MTikObjects), curusr, Nothing, Nothing, False)
                                    ' Ip.Length acts as a Boolean here, so any non-empty result
                                    ' counts; an empty result falls through to the removal below.
                                    If Ip.Length Then
                                        WriteToLog2("[" & MTikObjects.MyConnection.IP & ":" & MTikObjects.MyConnection.Port & "] - " & String.Format(Strings(154), cip.IP, usrZ2.Autorize.Client, curusr.Autorize.Client, Ip))
                                        cip.IP = Ip
                                        Continue For
                                    End If

                                End If
                                ' The two users share the address and the dial-in case did not
                                ' resolve it: the entry is removed, a blank entry is added if none
                                ' remain, and the scan of found users stops because ipm no longer
                                ' names this entry.
                                WriteToLog("[" & MTikObjects.MyConnection.IP & ":" & MTikObjects.MyConnection.Port & "] - IP адрес " & String.Format(Strings(155), cip.IP, usrZ2.Autorize.Client, curusr.Autorize.Client))
                                curusr.Autorize.IP_MAC.RemoveAt(ipm) ' такой адрес уже занят
                                If curusr.Autorize.IP_MAC.Count = 0 Then curusr.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, curusr))
                                Exit For
                            ElseIf IsNothing(usrZ2) = False Then ''два элемента одного Юзера
                                Dim ipmGone As Boolean = False
                                For ipm2 = usrZ2.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    For ipm22 = usrZ2.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                        If ipm2 <> ipm22 AndAlso ipm2 = ipm Then
                                            If usrZ2.Autorize.IP_MAC(ipm2).IP = usrZ2.Autorize.IP_MAC(ipm22).IP Then
                                                If usrZ2.Autorize.IP_MAC(ipm2).IP.Length > 6 Then
                                                    curusr.Autorize.IP_MAC.RemoveAt(ipm)
                                                    ipmGone = True
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                                If ipmGone Then Exit For
                            End If
                        Next
                        ' BreakSyncOneTime2 is a shared one-shot flag: it is reset and the run
                        ' jumps to label 100, which closes the router client and logs the end.
                        If BreakSyncOneTime2 Then
                            BreakSyncOneTime2 = False
                            GoTo 100
                        End If
                    Next
                    ' Keeps at least one IP_MAC entry on every linked user after the removals
                    ' above.
                    If curusr.Autorize.IP_MAC.Count = 0 Then curusr.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, curusr))

                    ' Only spaces are trimmed from both ends; tabs and other whitespace stay.
                    curusr.Autorize.Client = curusr.Autorize.Client.Trim(" ")
                    curusr.Autorize.Login = curusr.Autorize.Login.Trim(" ")
                    curusr.Autorize.Pass = curusr.Autorize.Pass.Trim(" ")

                    ' A linked user without a client name is only logged, not changed.
                    If curusr.Autorize.Client.Length = 0 Then
                        WriteToLog2("[" & MTikObjects.MyConnection.IP & ":" & MTikObjects.MyConnection.Port & "] - " & Strings(156))
                    End If
                    MTikObjects.MTik2.MyLastTick = Now
                End If
                ' Sleeps 10 ms on every tenth user index.
                If y Mod 10 = 0 Then Thread.Sleep(10)
            Next


            ' Router stage: a disabled connection skips all remote checks.
            If MTikObjects.MyConnection.Enabled = False Then GoTo 100
            If MTikObjects.MTik2.Connected = False Then
                If MTikObjects.MyConnection.Enabled = False Then GoTo 100
                ' When ConnectToMikroTik returns Nothing, the filter check is skipped and work
                ' resumes at label 2; a failed Login closes the client, so Connected decides what
                ' follows.
                If IsNothing(MTikObjects.MTik2.ConnectToMikroTik(False)) = True Then GoTo 2
                If MTikObjects.MTik2.Login(MTikObjects.MyConnection.Login, MTikObjects.MyConnection.Pass, False) = False Then
                    MTikObjects.MTik2.Close()
                End If
            End If
            If MTikObjects.MTik2.Connected = True And MTikObjects.MyConnection.UseFirewall Then
                ' Filter rules are read in full, parsed by GetMTRI and compared pairwise; for a
                ' pair with equal CommentUP starting with MIKROBILL, the rule at u2 is queued for
                ' removal rather than removed now.
                MTikObjects.MTik2.Send("/ip/firewall/filter/print", True)
                Dim ar2 As List(Of String) = MTikObjects.MTik2.ReadToEnd(False, 0, False)
                If MTikObjects.MTik2.isSocketConnected = False Then GoTo 100
                MTikObjects.MTik2.MyLastTick = Now
                If IsNothing(ar2) = False Then
                    Dim mt As List(Of MTRI) = GetMTRI(ar2)
                    For u As Long = mt.Count - 1 To 0 Step -1
                        For u2 As Long = mt.Count - 1 To 0 Step -1
                            If u <> u2 Then
                                If mt(u2).CommentUP.StartsWith("MIKROBILL") Then
                                    If mt(u).CommentUP = mt(u2).CommentUP Then
                                        Dim sbd As New StringBuilder
                                        ' Each queued command is a remove sentence built from
                                        ' ReturnWithLen words, with the item ID in a =numbers=
                                        ' word and a trailing null character appended.
                                        sbd.Append(ReturnWithLen("/ip/firewall/filter/remove"))
                                        sbd.Append(ReturnWithLen("=numbers=" & mt(u2).ID) & vbNullChar)
                                        MTikObjects.DelayedActions.Add(sbd)
                                        ' The duplicate is also dropped from the local list so it
                                        ' is not matched again; if u now lies past the end, it is
                                        ' moved to the new last index.
                                        mt.RemoveAt(u2)
                                        If u >= mt.Count Then u = mt.Count - 1
                                    End If
                                End If
                            End If
                        Next
                        Thread.Sleep(5)
                    Next
                End If
            End If
2:
            ' Label 2 is also reached when connecting failed; an empty IP ends the run, and a
            ' client that is not connected skips to the NAT stage.
            If MTikObjects.MyConnection.IP.Length = 0 Then GoTo 100
            MTikObjects.MTik2.ParentGUID = MTikObjects.MyConnection.GUID
            If MTikObjects.MTik2.Connected = False Then GoTo inatr


            ' Address lists come from AddressListsGlobalData, not a fresh print, and only entries
            ' whose comment or list name starts with MIKROBILL are compared.
            Dim AArray As List(Of MTRI) = MTikObjects.AddressListsGlobalData

            start = Now
            Dim mta As List(Of MTRI) = New List(Of MTRI)
            For z = 0 To AArray.Count - 1
                If AArray(z).CommentUP.StartsWith("MIKROBILL") Then
                    mta.Add(AArray(z))
                ElseIf AArray(z).listUP.StartsWith("MIKROBILL") Then
                    mta.Add(AArray(z))
                End If
            Next
            For u As Long = mta.Count - 1 To 0 Step -1
                For u2 As Long = mta.Count - 1 To 0 Step -1
                    If u <> u2 Then
                        ' Entries are duplicates when list and comment match and the addresses
                        ' agree: by address2 when it is nonzero, and by the address text when both
                        ' address2 values are 0.
                        If mta(u).address2 = mta(u2).address2 Then

                            If mta(u).address2 <> 0 Then
                                If mta(u).list = mta(u2).list And mta(u).Comment = mta(u2).Comment Then

                                    Dim sbd As New StringBuilder
                                    sbd.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                    sbd.Append(ReturnWithLen("=numbers=" & mta(u2).ID) & vbNullChar)
                                    MTikObjects.DelayedActions.Add(sbd)
                                    mta.RemoveAt(u2)
                                    If u >= mta.Count Then u = mta.Count - 1
                                End If
                            Else
                                If mta(u).address = mta(u2).address Then
                                    If mta(u).list = mta(u2).list And mta(u).Comment = mta(u2).Comment Then

                                        Dim sbd As New StringBuilder
                                        sbd.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                        sbd.Append(ReturnWithLen("=numbers=" & mta(u2).ID) & vbNullChar)
                                        MTikObjects.DelayedActions.Add(sbd)
                                        mta.RemoveAt(u2)
                                        If u >= mta.Count Then u = mta.Count - 1
                                    End If
                                End If
                            End If

                        End If
                    End If
                Next
            Next

            sted = (Now - start).TotalMilliseconds

            ' Err.Description is cleared so the check in the mangle loop reacts only to errors
            ' recorded after this point.
            Err.Description = ""

            If MTikObjects.MyConnection.ProcessMangle Then
                MTikObjects.MTik2.Send("/ip/firewall/mangle/print", True)
                Dim MTA_ As List(Of String) = MTikObjects.MTik2.ReadToEnd(False, 0, False)
                If MTikObjects.MTik2.isSocketConnected = False Then GoTo 100
                Dim MT4 As List(Of MTRI) = GetMTRI(MTA_)

                Dim mta3 As List(Of MTRI) = New List(Of MTRI)
                For y = 0 To MT4.Count - 1
                    If MT4(y).CommentUP.StartsWith("MIKROBILL") Then
                        mta3.Add(MT4(y))
                    End If
                Next
                For u As Long = mta3.Count - 1 To 0 Step -1
                    For u2 As Long = mta3.Count - 1 To 0 Step -1
                        ' Mangle rules pair up when comments match and either the source or the
                        ' destination address list matches; only comments starting with MIKROBILL_
                        ' are removed, and a recorded Err.Description sends control to the NAT
                        ' stage.
                        If u <> u2 AndAlso (mta3(u).src_address_list = mta3(u2).src_address_list Or mta3(u).dst_address_list = mta3(u2).dst_address_list) And mta3(u).Comment = mta3(u2).Comment Then
                            If mta3(u).CommentUP.StartsWith("MIKROBILL_") = False Then Continue For
                            If Err.Description.Length > 0 Then GoTo inatr
                            Dim sbd As New StringBuilder
                            sbd.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                            sbd.Append(ReturnWithLen("=numbers=" & mta3(u2).ID) & vbNullChar)
                            MTikObjects.DelayedActions.Add(sbd)
                            mta3.RemoveAt(u2)
                            If u >= mta3.Count Then u = mta3.Count - 1
                        End If
                    Next
                Next

            End If
inatr:
            ' NAT rules are read fresh; for a MIKROBILL comment, the entry at y is kept and other
            ' entries with the same CommentUP and a non-empty ID are queued for removal.
            MTikObjects.MTik2.Send("/ip/firewall/nat/print", True)
            Dim MT5 As List(Of MTRI) = GetMTRI(MTikObjects.MTik2.ReadToEnd(False, 0, False))
            If MTikObjects.MTik2.isSocketConnected = False Then GoTo 100
            MTikObjects.MTik2.MyLastTick = Now
            For y = 0 To MT5.Count - 1


                ' A For loop evaluates its end value once, so after RemoveAt shrinks MT5 these
                ' guards stop y and y2 from indexing past the end.
                If y > MT5.Count - 1 Then Exit For
                If MT5(y).CommentUP.StartsWith("MIKROBILL") Then
                    For y2 = 0 To MT5.Count - 1
                        If y2 > MT5.Count - 1 Then Exit For
                        If MT5(y).CommentUP = MT5(y2).CommentUP And Not (y = y2) Then
                            If MT5(y2).ID.Length = 0 Then Continue For
                            Dim sbd As New StringBuilder
                            sbd.Append(ReturnWithLen("/ip/firewall/nat/remove"))
                            sbd.Append(ReturnWithLen("=numbers=" & MT5(y2).ID) & vbNullChar)
                            MTikObjects.DelayedActions.Add(sbd)
                            MT5.RemoveAt(y2)
                        End If
                    Next
                End If
                If BreakSyncOneTime2 Then
                    BreakSyncOneTime2 = False
                    GoTo 100
                End If
            Next

            ' ARP entries are read fresh; a pair with equal numeric address, numeric MAC and
            ' interface has both IDs queued for removal, so no copy is kept.
            MTikObjects.MTik2.Send("/ip/arp/print", True)
            Dim MT6raw As New List(Of String)

            MT6raw.AddRange(MTikObjects.MTik2.ReadToEnd(False, 0, False))
            If MTikObjects.MTik2.isSocketConnected = False Then GoTo 100
            MTikObjects.MTik2.MyLastTick = Now
            Dim mt6 As List(Of MTRI) = GetMTRI(MT6raw)
            For u As Integer = mt6.Count - 1 To 0 Step -1
                ' These guards stop the loops once removals leave u or u2 negative.
                If u < 0 Then Exit For
                For u2 As Integer = mt6.Count - 1 To 0 Step -1
                    If u2 < 0 Then Exit For
                    If u <> u2 Then
                        If mt6(u).address2 = mt6(u2).address2 AndAlso mt6(u).MAC_address2 = mt6(u2).MAC_address2 And mt6(u).InterfaceName = mt6(u2).InterfaceName Then
                            Dim sbd As New StringBuilder
                            sbd.Append(ReturnWithLen("/ip/arp/remove"))
                            sbd.Append(ReturnWithLen("=numbers=" & mt6(u).ID) & vbNullChar)
                            MTikObjects.DelayedActions.Add(sbd)

                            sbd = New StringBuilder
                            sbd.Append(ReturnWithLen("/ip/arp/remove"))
                            sbd.Append(ReturnWithLen("=numbers=" & mt6(u2).ID) & vbNullChar)
                            MTikObjects.DelayedActions.Add(sbd)
                            mt6.RemoveAt(u)
                            mt6.RemoveAt(u2)
                            ' u is stepped back one extra place after the two removals before the
                            ' inner loop is left.
                            u = u - 1
                            Exit For
                        End If
                    End If
                Next
                If BreakSyncOneTime2 Then
                    BreakSyncOneTime2 = False
                    GoTo 100
                End If
                MTikObjects.MTik2.MyLastTick = Now
                ' The tick is refreshed per entry, and the thread sleeps 10 ms whenever u is a
                ' multiple of 100.
                If u Mod 100 = 0 Then Thread.Sleep(10)
            Next

            Dim DSI As Integer = (Now - start).TotalSeconds

100:

            ' Label 100 is the shared exit for normal completion and every early jump; each path
            ' that reaches it closes MTik2 and logs the end.
            MTikObjects.MTik2.Close()

            FullLog(MTikObjects.MyConnection.IP & ":" & MTikObjects.MyConnection.Port & "  --  Diagnose end!")
        Catch ex As Exception
            ' Exceptions are logged through ErrorToLog and not rethrown, so a caller of Go sees no
            ' failure.
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
End Namespace
