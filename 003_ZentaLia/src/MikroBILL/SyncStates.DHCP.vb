' Reconciles the DHCP server leases on one MikroTik router with the billing users' IP/MAC entries
' through the router API. It reads every lease once, parses each reply into an MTRI, then walks
' the leases from last to first and matches each one to a user by MAC and by IP. Leases whose MAC
' and IP point to different users or entries are made static and set to random addresses, then in
' a later pass get a user's real address or are removed. Matched leases are rewritten so address,
' MAC, server, comment and client-id follow the user's entry, and unmatched leases carrying this
' program's comment marks are removed. A final per-user pass queues make-static actions and DHCP
' record actions for entries that no lease used; removals and some make-static commands wait in
' DelayedActions2 until ProcessDelayed sends them.
Imports System.Text

Namespace ZentaLia


Partial Class SyncStates

    Public Sub ProcessDHCP(ByVal MyTik As MikroTik, ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User))
        ' Holds prebuilt API sentences, each a StringBuilder of ReturnWithLen words ended by a
        ' null char; ProcessDelayed sends them at the end of the method or when
        ' TemporaruStopActions interrupts a loop.
        Dim DelayedActions2 As New List(Of StringBuilder)


        Try

            ' Cleared on every call, even when the method exits just below, so the make-static
            ' bookkeeping shared by the main pass and the per-user pass covers only this run.
            MyConnection.MakedDHCPstatic.Clear()
            If NO_READ_DHCP_LEASE Then Exit Sub
            If MyConnection.ReadIPFromDHCP = False Then Exit Sub
            ' Collects leases that were made static and given a random address; the loop after the
            ' main pass either moves each one to a user's real IP or removes it.
            Dim AddressListDynamicToStaticToMoveAfter As New List(Of MTRI)

            ' API logging is suppressed only while the print command is sent, and switched back on
            ' before the reply is read.
            MyTik.TemporaryNoWriteAPIlogs = True

            'Move dynamic DHCP records to confirm that active user has correct DHCP record in existing list
            Dim DHCP_IP_LIST As List(Of MTRI)
            Dim DHCP_LIST As List(Of String)


            ' Only the two words of the print command are sent under NetworkLock; the reply is
            ' read and all later Send3 calls are made outside the lock.
            SyncLock MyTik.NetworkLock
                MyTik.Send("/ip/dhcp-server/lease/print", False)
                ' The .proplist limits each reply to the attributes that FindParams_DHCP2 parses
                ' into an MTRI below.
                MyTik.Send("=.proplist=.id,address,mac-address,active-address,client-id,server,host-name,comment,dynamic", True)
            End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False
            DHCP_IP_LIST = CType(New List(Of MTRI), List(Of MTRI))


            ' Each string in the returned list is one lease reply; a dropped connection ends the
            ' method before anything is changed on the router.
            DHCP_LIST = MyTik.ReadToEnd(False, 0, False, False)
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If


            'preparsing
            For Each L As String In DHCP_LIST
                ' Parses one reply into an MTRI, with numeric forms such as address2 and
                ' MAC_address2 alongside the text fields.
                Dim RR As MTRI = MTstackF.FindParams_DHCP2(L, Nothing)
                DHCP_IP_LIST.Add(RR)
            Next


            ' Positions in DHCP_IP_LIST of leases matched to a non-dial-in user; the per-user pass
            ' looks only at these leases.
            Dim TMPindexesOfDHCP As New List(Of Integer)

            ' One flag per user and per IP_MAC entry, set when a lease matched that entry; for 3
            ' users the array is 3 by 1000. An entry index above 999 throws, and the per-lease
            ' Catch logs it.
            Dim TMP_UsageFlagArray(tmp_UsersArray.Count - 1, 999) As Boolean '1000 dhcp records per user


            'MAIN UNIFIED IP MAC LIST
            For i2 As Integer = DHCP_IP_LIST.Count - 1 To 0 Step -1
                ' Each lease has its own Try, so an exception is logged and the loop goes on with
                ' the next lease.
                Try

                    ' On a stop request the queued delayed actions are still sent before leaving.
                    If TemporaruStopActions Then
                        ProcessDelayed(DelayedActions2)
                        Exit Sub
                    End If

                    Dim USRWithSegmentedLANList As New List(Of User)

                    Dim ADL As MTRI = DHCP_IP_LIST.Item(i2)
                    ' Leases without a numeric address are skipped.
                    If ADL.address2 = 0 Then Continue For
                    Dim MACSTR As String = ADL.MAC_address
                    Dim MAC_PHYSTR As Long = MACtoLong(ADL.MAC_address)
                    ' MAC_address is preferred; ADL.MAC is used only when MAC_address has 5 or
                    ' fewer characters and ADL.MAC has more.
                    If ADL.MAC.Length > 5 And Not MACSTR.Length > 5 Then
                        MACSTR = ADL.MAC
                        MAC_PHYSTR = MACtoLong(ADL.MAC)
                    End If
                    Dim AS_Usr As String = ADL.address
                    ' When address has fewer than 6 characters, active_address is used for the
                    ' server-IP check below.
                    If AS_Usr.Length < 6 Then AS_Usr = ADL.active_address
                    If MACSTR.Length < 6 Then Continue For

                    ' Leases whose address is one of the server's own IPs are never touched.
                    If Back_MT_Controller.Parent.ServerIPList.IndexOf(AS_Usr) > -1 Then Continue For


                    Dim IND2 As Integer = -1
                    Dim IND3 As Integer = -1
                    Dim IND4 As Integer = -1

                    'First, try to find by MAC
                    If MAC_PHYSTR <> 0 Then
                        ' Searches by numeric MAC only when one was parsed; IND2 is then used as
                        ' an index into tmp_UsersArray, and IND3 is compared with IND4 from the IP
                        ' search. The first value GetStartIndex derives from the lease comment is
                        ' passed on as well.
                        FindIndexCore.FindUSRindexFromLeaseMAC2(MAC_PHYSTR, MyConnection, True, -1, GetStartIndex(ADL.Comment)(0), ADL.Server, IND2, IND3)
                    Else
                    End If

                    'find neccessary IP address
                    Dim Us3 As User = FindIndexCore.FindUserFromIP3(ADL.address2, GetStartIndex(ADL.Comment)(0), True, -1, Nothing, UsersOnThisTik, IND4)
                    Dim Us2 As User = Nothing
                    If IND2 > -1 Then Us2 = tmp_UsersArray(IND2)

                    Dim USRSelection As User = Nothing
                    If IsNothing(Us3) = False Then
                        USRSelection = Us3
                    End If
                    Dim FIND_ADL_Index As Integer = -1


                    ' When both searches found a user, the lease counts as segmented if the users
                    ' differ by ShortGUID, or if they are the same user but IND3 and IND4 differ,
                    ' because then control falls through to the label below. Only equal indexes
                    ' for the same user skip to SegmentChecked.
                    If IsNothing(Us2) = False And IsNothing(USRSelection) = False Then
                        If Us2.Autorize.ShortGUID <> USRSelection.Autorize.ShortGUID Then GoTo ThisIPisSegmented
                        If IND3 = IND4 Then GoTo SegmentChecked
ThisIPisSegmented:
                        AddressListDynamicToStaticToMoveAfter.Add(ADL)
                        Dim RNDGEN As New Random

                        'Make record static
                        If ADL.Dynamic And ADL.ID.Length > 0 Then
                            Dim LST_s2 As New List(Of String)
                            LST_s2.Add("/ip/dhcp-server/lease/make-static")
                            LST_s2.Add("=numbers=" & ADL.ID)
                            MyTik.Send3(LST_s2)
                            Dim RES2 As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If


                        Dim LST2 As New List(Of String)
                        LST2.Clear()
                        LST2.Add("/ip/dhcp-server/lease/set")

                        LST2.Add("=numbers=" & DHCP_IP_LIST(i2).ID)
                        LST2.Add("=address=" & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255))
                        MyTik.Send3(LST2)
                        Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If

                        ' Every other lease whose IP or MAC belongs to either of the two users
                        ' gets the same treatment: it is queued for the move loop, made static if
                        ' it is dynamic, and set to a random address.
                        For i5 As Integer = DHCP_IP_LIST.Count - 1 To 0 Step -1
                            If i5 = i2 Then Continue For
                            Dim ADLP As MTRI = DHCP_IP_LIST.Item(i5)
                            Dim CGH1 As Boolean = Not IsNothing(FindIndexCore.FindIPIndex(Us2, ADLP.address2, False, "", -1, Nothing, False))
                            Dim CGH2 As Boolean = Not IsNothing(FindIndexCore.FindIPIndex(USRSelection, ADLP.address2, False, "", -1, Nothing, False))
                            Dim CGH3 As Boolean = Not IsNothing(FindIndexCore.FindMACIndex(Us2, ADLP.MAC_address2, -1))
                            Dim CGH4 As Boolean = Not IsNothing(FindIndexCore.FindMACIndex(USRSelection, ADLP.MAC_address2, -1))

                            If CGH1 Or CGH2 Or CGH3 Or CGH4 Then
                                AddressListDynamicToStaticToMoveAfter.Add(ADLP)
                                Dim RNDGEN2 As New Random

                                'Make record static
                                If ADLP.Dynamic And ADLP.ID.Length > 0 Then
                                    LST2.Clear()
                                    LST2.Add("/ip/dhcp-server/lease/make-static")
                                    LST2.Add("=numbers=" & ADLP.ID)
                                    MyTik.Send3(LST2)
                                    MyTik.ReadToEnd(False, 0, False, False)
                                    If MyTik.Connected = False Then
                                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                        Exit Sub
                                    End If
                                End If

                                LST2.Clear()
                                LST2.Add("/ip/dhcp-server/lease/set")

                                LST2.Add("=numbers=" & ADLP.ID)
                                LST2.Add("=address=" & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255))
                                MyTik.Send3(LST2)
                                MyTik.ReadToEnd(False, 0, False, False)
                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            End If
                        Next


                        Dim DHCP_client_ID_Str As String = ""

SegmentChecked:
                    End If


                    ' Continues when at least one search found a user; otherwise the lease falls
                    ' to the removal branch.
                    If IsNothing(Us2) = False Or IsNothing(USRSelection) = False Then

                        ' When only the IP search matched, Us3 and its Ind stand in for the
                        ' MAC-matched user.
                        If IND2 < 0 And IsNothing(Us3) = False Then
                            IND2 = Us3.Ind
                            Us2 = Us3
                        End If


                        ' Dial-in users whose group has NoDHCPandARPForPPP get the lease removed
                        ' through the DHCPremove label.
                        If Us2.Autorize.DialIn = True And Us2.Billing.Group.NoDHCPandARPForPPP Then GoTo DHCPremove
                        Us2.ActiveState.HostName = ADL.HostName

                        ' Recorded before the dial-in check below, so the per-user pass can see
                        ' this lease for any matched user.
                        TMPindexesOfDHCP.Add(i2)

                        'check for mac in IP list
                        Dim FIND_ADL As Settings.IP_MAC_Info = FindIndexCore.FindIPIndex2(Us2, ADL.address2, -1)

                        ' A blank IP_MAC_Info stands in when the user has no entry with this IP,
                        ' so the property accesses below still work; changes to it are not kept on
                        ' any user.
                        If IsNothing(FIND_ADL) Then FIND_ADL = New Settings.IP_MAC_Info("", "", 0, "", 0, Nothing)

                        If Us2.Autorize.DialIn = False Then

                            ' Ties the entry to this lease's ID, to this connection's GUID and to
                            ' the lease's position i2 in DHCP_IP_LIST.
                            FIND_ADL.SetDHCPrecordID(ADL.ID, MyConnection.GUID, i2)

                            ' And binds tighter than Or here, so the lease MAC is copied into an
                            ' entry whose MAC is empty when the entry's comment starts with
                            ' "[WEB", or when the group takes the first MAC and none was obtained
                            ' yet, or when the user has SingleMACimport set. SingleMACimport is
                            ' cleared after a single capture.
                            If FIND_ADL.Comment.StartsWith("[WEB") And FIND_ADL.MAC = "" OrElse (Us2.Billing.Group.GetUsersFirstMAC And FIND_ADL.FirstMACwasObtained = False Or Us2.ActiveState.SingleMACimport) And FIND_ADL.MAC = "" Then
                                FIND_ADL.MAC = MACSTR.ToLower
                                FIND_ADL.FirstMACwasObtained = True
                                Us2.ActiveState.SingleMACimport = False
                            End If


                            Dim FIND_IP_INDEX2 As Settings.IP_MAC_Info = Nothing
                            ' FIND_ADL_Index is still -1 at this point, so the lookup runs
                            ' whenever the MAC search gave a user index.
                            If IND2 > -1 And FIND_ADL_Index < 0 Then
                                FIND_IP_INDEX2 = FindIndexCore.FindIPIndex(Us2, ADL.address2, True, "", FIND_ADL_Index, Nothing, False)
                            End If
                            ' A negative FIND_ADL_Index means no entry position was found for this
                            ' lease; it is then made static without checking Dynamic, queued for
                            ' the move loop, and set to a random address like a segmented lease.
                            If FIND_ADL_Index < 0 Then
                                AddressListDynamicToStaticToMoveAfter.Add(ADL)
                                Dim RNDGEN As New Random

                                'Make record static
                                Dim LST_m2 As New List(Of String)
                                If ADL.ID.Length > 0 Then
                                    LST_m2.Add("/ip/dhcp-server/lease/make-static")
                                    LST_m2.Add("=numbers=" & ADL.ID)
                                    MyTik.Send3(LST_m2)
                                    Dim RW As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                                End If
                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If

                                LST_m2.Clear()
                                LST_m2.Add("/ip/dhcp-server/lease/set")

                                LST_m2.Add("=numbers=" & ADL.ID)


                                LST_m2.Add("=address=" & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255) & "." & RNDGEN.Next(1, 255))
                                MyTik.Send3(LST_m2)
                                Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                            Else
                                ' A non-negative FIND_ADL_Index is the position of the matching
                                ' entry in the user's IP_MAC; the flag stops the per-user pass
                                ' from treating that entry as unused.
                                TMP_UsageFlagArray(IND2, FIND_ADL_Index) = True

                                ' The comment this code writes to leases it manages; removal of
                                ' unmatched leases later looks for its "(MikroBill)" mark.
                                Dim ClientCommentPrefix As String = GetComment(Us2, False) & " (MikroBill)"


                                If FIND_ADL_Index < 0 Then FIND_ADL_Index = 0
                                Dim DelayedCommentUpdate As Boolean = (ADL.Comment <> ClientCommentPrefix)
                                ' A lease whose comment was flagged with an encoding problem never
                                ' triggers a comment rewrite.
                                If DelayedCommentUpdate = True Then If ADL.CommentEncodeProblem = True Then DelayedCommentUpdate = False

                                'corect mac
                                If (FIND_IP_INDEX2.IsCorrectMAC) Then


                                    ' The server and the client-id string are worked out first so
                                    ' that they can be compared with the lease's current values.
                                    Dim DHCP_server As String = GetDHCP_Server(Us2, MyConnection)


                                    Dim DHCP_client_ID_Str As String = ""
                                    ' Client-id has the form "1:" followed by the MAC, for example
                                    ' "1:aa:bb:cc:dd:ee:ff" for MAC aa:bb:cc:dd:ee:ff.
                                    If Us2.Billing.Group.UseClientID Then DHCP_client_ID_Str = "1:" & FIND_IP_INDEX2.MAC

                                    ' And binds tighter than Or, so an IP difference counts only
                                    ' when the lease's address text is longer than 5 characters;
                                    ' any MAC, server, comment or client-id difference triggers a
                                    ' full rewrite on its own.
                                    If FIND_IP_INDEX2.MAC_Upper <> MACSTR Or FIND_IP_INDEX2.IP_INT <> ADL.address2 And ADL.address.Length > 5 Or ADL.Server <> DHCP_server Or DelayedCommentUpdate Or DHCP_client_ID_Str <> ADL.ClientID Then


                                        'remove double DHCP record
                                        For i3 = 0 To DHCP_IP_LIST.Count - 1

                                            ' Finds the first other lease that holds the entry's
                                            ' IP and queues its removal in DelayedActions2, so it
                                            ' is sent only after the main pass; Exit For limits
                                            ' this to one duplicate per lease.
                                            If DHCP_IP_LIST.Item(i3).address2 = FIND_IP_INDEX2.IP_INT And Us2.Autorize.IP_MAC(FIND_ADL_Index).IP_INT <> 0 Then
                                                If i3 <> i2 Then
                                                    Dim DHCPremove_LST As New StringBuilder
                                                    DHCPremove_LST.Append(ReturnWithLen("/ip/dhcp-server/lease/remove"))
                                                    DHCPremove_LST.Append(ReturnWithLen("=numbers=" & DHCP_IP_LIST.Item(i3).ID) & vbNullChar)
                                                    DelayedActions2.Add(DHCPremove_LST)

                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        Dim LST As New StringBuilder
                                        If ADL.Dynamic And ADL.ID.Length > 0 Then
                                            ' A lease ID is made static at most once per run,
                                            ' before the set below.
                                            If MyConnection.MakedDHCPstatic.IndexOf(ADL.ID) < 0 Then
                                                MyConnection.MakedDHCPstatic.Add(ADL.ID)
                                                Dim LST_ms As New List(Of String)
                                                LST_ms.Add("/ip/dhcp-server/lease/make-static")
                                                LST_ms.Add("=numbers=" & ADL.ID)
                                                MyTik.Send3(LST_ms)
                                                MyTik.ReadToEnd(False, 0, False, False)
                                                If MyTik.Connected = False Then
                                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                    Exit Sub
                                                End If
                                            End If
                                        End If

                                        ' Rewrites the whole lease from the entry; an empty
                                        ' client-id clears any client-id on the router when the
                                        ' group does not use one.
                                        Dim LST2 As New List(Of String)

                                        LST2.Add("/ip/dhcp-server/lease/set")

                                        LST2.Add("=numbers=" & ADL.ID)

                                        LST2.Add("=comment=" & ClientCommentPrefix)
                                        LST2.Add("=address=" & FIND_IP_INDEX2.IP)

                                        LST2.Add("=server=" & DHCP_server)
                                        LST2.Add("=mac-address=" & FIND_IP_INDEX2.MAC)
                                        If Us2.Billing.Group.UseClientID Then
                                            LST2.Add("=client-id=1:" & FIND_IP_INDEX2.MAC)
                                        Else
                                            LST2.Add("=client-id=")
                                        End If

                                        MyTik.Send3(LST2)
                                        Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If

                                    Else
                                    End If
                                Else
                                    ' With an incorrect MAC only the comment is corrected and the
                                    ' client-id is cleared; GoTo NextI2 then skips the comment and
                                    ' client-id steps below.
                                    If ClientCommentPrefix <> ADL.Comment Then
                                        Dim LST2 As New List(Of String)
                                        LST2.Add("/ip/dhcp-server/lease/set")
                                        LST2.Add("=numbers=" & ADL.ID)
                                        LST2.Add("=comment=" & ClientCommentPrefix)

                                        LST2.Add("=client-id=")
                                        MyTik.Send3(LST2)
                                        Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If

                                    End If

                                    GoTo NextI2
                                End If

                                'update comment in tik
                                If DelayedCommentUpdate = True Then
                                    Dim LST2 As New List(Of String)
                                    LST2.Add("/ip/dhcp-server/lease/set")
                                    LST2.Add("=numbers=" & ADL.ID)
                                    LST2.Add("=comment=" & ClientCommentPrefix)
                                    MyTik.Send3(LST2)
                                    Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                                    If MyTik.Connected = False Then
                                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                        Exit Sub
                                    End If
                                End If

                                'set clientid if needed
                                If Us2.Billing.Group.UseClientID Then
                                    If FIND_IP_INDEX2.IsCorrectMAC Then
                                        ' Sends a client-id only when the "1:"-prefixed MAC
                                        ' differs from what the lease already has.
                                        If "1:" & FIND_IP_INDEX2.MAC <> ADL.ClientID Then
                                            Dim LST2 As New List(Of String)
                                            LST2.Add("/ip/dhcp-server/lease/set")
                                            LST2.Add("=numbers=" & ADL.ID)

                                            LST2.Add("=client-id=1:" & FIND_IP_INDEX2.MAC)
                                            MyTik.Send3(LST2)
                                            Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                                            If MyTik.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Exit Sub
                                            End If
                                        End If
                                    Else
                                        Dim LST2 As New List(Of String)
                                        LST2.Add("/ip/dhcp-server/lease/set")
                                        LST2.Add("=numbers=" & ADL.ID)
                                        LST2.Add("=client-id=")
                                        MyTik.Send3(LST2)
                                        Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If


                                        Dim DHCP_client_ID_Str As String = ""
                                    End If
                                End If


                            End If
                        End If

                    Else
                        ' A lease that matched no user is removed only when its comment contains
                        ' "(MikroBill)" or "|"; both marks appear in the comments this code
                        ' writes, and all other leases are left alone.
                        If ADL.Comment.Contains("(MikroBill)") Or ADL.Comment.Contains("|") Then
DHCPremove:

                            Dim LST2 As New List(Of String)
                            LST2.Add("/ip/dhcp-server/lease/remove")
                            LST2.Add("=numbers=" & ADL.ID)
                            MyTik.Send3(LST2)
                            Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If

                        End If
                    End If

' Target of the incorrect-MAC path, so that lease goes straight to the next one.
NextI2:
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next


            'Move records after
            For i As Integer = AddressListDynamicToStaticToMoveAfter.Count - 1 To 0 Step -1
                Dim USRS_MAC As String = AddressListDynamicToStaticToMoveAfter(i).MAC_address
                Dim USRS_MAC_P As Long = MACtoLong(AddressListDynamicToStaticToMoveAfter(i).MAC_address)
                If AddressListDynamicToStaticToMoveAfter(i).MAC.Length > 5 And Not USRS_MAC.Length > 5 Then
                    USRS_MAC = AddressListDynamicToStaticToMoveAfter(i).MAC
                    USRS_MAC_P = MACtoLong(AddressListDynamicToStaticToMoveAfter(i).MAC)
                End If

                'Process only if MAC exists
                If Not Nothing = USRS_MAC_P Then

                    Dim FIND_USR_id As Integer = -1
                    ' FIND_USR_id receives the position in FIND_USR2's IP_MAC that matched the
                    ' MAC; -1 means no user entry holds this MAC.
                    Dim FIND_USR2 As User = FindIndexCore.FindUSRindexFromLeaseMAC2(USRS_MAC_P, MyConnection, True, -1, GetStartIndex(AddressListDynamicToStaticToMoveAfter.Item(i).Comment)(0), AddressListDynamicToStaticToMoveAfter.Item(i).Server, 0, FIND_USR_id)
                    If FIND_USR_id > -1 Then

                        Dim LST2 As New List(Of String)
                        LST2.Add("/ip/dhcp-server/lease/set")
                        LST2.Add("=numbers=" & AddressListDynamicToStaticToMoveAfter.Item(i).ID)
                        LST2.Add("=address=" & FIND_USR2.Autorize.IP_MAC(FIND_USR_id).IP)
                        MyTik.Send3(LST2)
                        Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                        ' When the set returns any reply lines, the lease is removed.
                        If RES.Count > 0 Then
                            LST2.Clear()
                            LST2.Add("/ip/dhcp-server/lease/remove")
                            LST2.Add("=numbers=" & AddressListDynamicToStaticToMoveAfter.Item(i).ID)

                            MyTik.Send3(LST2)
                            RES = MyTik.ReadToEnd(False, 0, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If

                        Dim DHCP_client_ID_Str As String = ""


                    Else

                        ' A lease whose MAC matches no user entry is removed.
                        Dim LST2 As New List(Of String)
                        LST2.Add("/ip/dhcp-server/lease/remove")
                        LST2.Add("=numbers=" & AddressListDynamicToStaticToMoveAfter.Item(i).ID)

                        MyTik.Send3(LST2)
                        Dim RES As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If

                        Dim DHCP_client_ID_Str As String = ""
                    End If
                End If
            Next


            ' Second pass over users, from last to first; users not linked to this connection and
            ' dial-in users are skipped.
            For i As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                Dim User1 As User = tmp_UsersArray(i)

                If Not User1.Billing.LinkedToTik3(MyConnection, False) Then Continue For

                If User1.Autorize.DialIn = False Then

                    If TemporaruStopActions Then
                        ProcessDelayed(DelayedActions2)
                        Exit Sub
                    End If

                    ' Builds the comment used to recognise a user's leases, for example "T1\C1
                    ' (MikroBill)|4" for tariff T1, client C1 and position 4, or "C1
                    ' (MikroBill)|4" when the tariff has no name; there are two spaces before
                    ' "(MikroBill)".
                    Dim TarifNameNative As String = If(User1.Billing.Tarif.Name.Length > 0, User1.Billing.Tarif.Name & "\" & User1.Autorize.Client & "  (MikroBill)|" & i, User1.Autorize.Client & "  (MikroBill)|" & i)

                    For Each I11 As Integer In TMPindexesOfDHCP

                        Dim USRS_MAC As String = ""
                        ' Guards against an index past the end of DHCP_IP_LIST before the lease is
                        ' read.
                        If I11 <= DHCP_IP_LIST.Count - 1 Then
                            USRS_MAC = DHCP_IP_LIST(I11).MAC_address


                            ' The user entry is looked up by the numeric MAC2, while the text MAC
                            ' is lowercased for the comparison further down.
                            Dim MACS_MAC As Long = DHCP_IP_LIST(I11).MAC2
                            If DHCP_IP_LIST.Item(I11).MAC.Length > 5 Then USRS_MAC = DHCP_IP_LIST.Item(I11).MAC
                            USRS_MAC = USRS_MAC.ToLower
                            If USRS_MAC.Length < 6 Then Continue For

                            Dim IP_MAC_IND As Integer = User1.Autorize.GetMACid2(MACS_MAC)

                            If DHCP_IP_LIST.Count < I11 Then Continue For
                            ' A lease belongs to this user when its MAC matches one of the user's
                            ' entries, or when its comment equals TarifNameNative exactly.
                            If IP_MAC_IND > -1 Or DHCP_IP_LIST.Item(I11).Comment = TarifNameNative Then
                                ' Grouped as (named tariff AndAlso dynamic lease with
                                ' MakeStaticMACOnly) OrElse (DropDynamicMAC with a dynamic lease);
                                ' DropDynamicMAC is cleared at once, so it acts a single time.
                                If User1.Billing.Tarif.Name.Length > 0 AndAlso (DHCP_IP_LIST.Item(I11).Dynamic And User1.Billing.Tarif.MakeStaticMACOnly) OrElse (User1.Billing.DropDynamicMAC And DHCP_IP_LIST.Item(I11).Dynamic) Then


                                    User1.Billing.DropDynamicMAC = False
                                    Dim LST_m2 As New StringBuilder
                                    If DHCP_IP_LIST.Item(I11).ID.Length > 0 Then
                                        ' The make-static is queued in DelayedActions2 only if
                                        ' this lease ID was not already made static during this
                                        ' run.
                                        If MyConnection.MakedDHCPstatic.IndexOf(DHCP_IP_LIST.Item(I11).ID) < 0 Then
                                            MyConnection.MakedDHCPstatic.Add(DHCP_IP_LIST.Item(I11).ID)
                                            LST_m2.Append(ReturnWithLen("/ip/dhcp-server/lease/make-static"))
                                            LST_m2.Append(ReturnWithLen("=numbers=" & DHCP_IP_LIST.Item(I11).ID) & vbNullChar)
                                            DelayedActions2.Add(LST_m2)
                                        End If
                                    End If
                                End If

                                If IP_MAC_IND > -1 Then

                                    Dim DelayedCommentUpdate As Boolean = (DHCP_IP_LIST.Item(I11).Comment <> TarifNameNative)
                                    If DelayedCommentUpdate = True Then If DHCP_IP_LIST.Item(I11).CommentEncodeProblem = True Then DelayedCommentUpdate = False

                                    'update dhcp record if something wrong
                                    If DHCP_IP_LIST.Item(I11).address <> User1.Autorize.IP_MAC(IP_MAC_IND).IP Or (DelayedCommentUpdate And USRS_MAC = User1.Autorize.IP_MAC(IP_MAC_IND).MAC) Or DHCP_IP_LIST.Item(I11).Server <> User1.Billing.Group.DHCP_Server Then
                                        If User1.Autorize.IP_MAC(IP_MAC_IND).IP.Length > 0 And Not User1.Autorize.IP_MAC(IP_MAC_IND).IP.Contains("/") Then

                                            If DHCP_IP_LIST.Item(I11).Dynamic = True And DHCP_IP_LIST.Item(I11).ID.Length > 0 Then
                                                If MyConnection.MakedDHCPstatic.IndexOf(DHCP_IP_LIST.Item(I11).ID) < 0 Then
                                                    MyConnection.MakedDHCPstatic.Add(DHCP_IP_LIST.Item(I11).ID)

                                                    Dim LST_m22 As New StringBuilder
                                                    LST_m22.Append(ReturnWithLen("/ip/dhcp-server/lease/make-static"))
                                                    LST_m22.Append(ReturnWithLen("=numbers=" & DHCP_IP_LIST.Item(I11).ID) & vbNullChar)

                                                    ' Unlike the commands above, this make-static goes
                                                    ' to the shared action stack as a DelayedAction2
                                                    ' tied to the user's entry, not to DelayedActions2;
                                                    ' it is the only action queued on this path.
                                                    Dim AK As New DelayedAction2(LST_m22, User1.Autorize.IP_MAC(IP_MAC_IND), DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Add, False, "")

                                                    AddToActionStack(AK, Back_MT_Controller.Parent)

                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    Next


                    ' Looks for entries that no lease matched during the main pass.
                    For i34 As Integer = User1.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim REC1 As Settings.IP_MAC_Info = User1.Autorize.IP_MAC(i34)
                        If TMP_UsageFlagArray.GetLength(0) > i Then
                            Dim Flagg0 As Boolean = TMP_UsageFlagArray(i, i34)

                            ' An entry with a valid MAC and IP, a MAC longer than 10 characters
                            ' and no matching lease loses its DHCP record ID for this connection.
                            If REC1.IsCorrectMAC And REC1.IsCorrectIP And Flagg0 = False And REC1.MAC.Length > 10 Then


                                REC1.SetDHCPrecordID("", MyConnection.GUID, -1)

                                If Not (User1.Autorize.DialIn = True And User1.Billing.Group.NoDHCPandARPForPPP) Then
                                    ' A DHCPrecordID action is queued for the entry, except for
                                    ' dial-in users whose group has NoDHCPandARPForPPP.
                                    Dim AST As New DelayedAction2(Nothing, REC1, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                    AddToActionStack(AST, Back_MT_Controller.Parent)
                                End If
                            End If
                        End If
                    Next

                End If
            Next
        Catch ex As Exception
            ' Logs errors from outside the per-lease Try, including the per-user pass; execution
            ' then continues to ProcessDelayed, so queued actions are still sent.
            ErrorToLog(ex, "", False, False, False)
        End Try


        ' Sends what DelayedActions2 collected during the main and per-user passes; exits on a
        ' lost connection skip this step.
        ProcessDelayed(DelayedActions2)

    End Sub

End Class

End Namespace
