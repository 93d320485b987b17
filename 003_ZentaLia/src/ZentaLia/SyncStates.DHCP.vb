' Reconciles a router's DHCP lease table with the billing users for one connection, in three
' passes over a single lease listing. The first pass matches each lease to a user by MAC and by
' IP, moves contested leases to random addresses, fixes owned leases' fields, and removes unowned
' leases that carry this program's comment marker. The second pass gives each moved lease back to
' the user owning its MAC, or deletes it. The third pass walks the users, queueing make-static
' commands and new lease records for IP/MAC pairs that no lease confirmed. Commands go out either
' at once through Send3/ReadToEnd or through DelayedCommandsToTik and the shared action stack.
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml.Serialization
Imports MikroTikAPI.MikroTik
Imports Newtonsoft.Json
Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' tmp_UsersArray is the user list whose positions index the rows of IsMatchFound and the user
    ''' index returned by the MAC lookup, while the IP lookup searches UsersOnThisTik instead. Any
    ''' Exit Sub inside the Try returns before the final ProcessDelayed call, so queued delayed
    ''' commands are dropped in those cases.
    ''' </summary>
    Public Sub ProcessDHCP(MyTik As MikroTik, MyConnection As Settings.Connection, tmp_UsersArray As List(Of User))
        ' Holds pre-encoded API sentences that are sent in one batch by ProcessDelayed, either at
        ' the end of the method or when TemporaruStopActions interrupts a loop.
        Dim DelayedCommandsToTik As New List(Of StringBuilder)
        ' One generator shared by every address scramble in this call, so successive scrambled
        ' leases get different random addresses.
        Dim LeaseAddressRand As New Random
        Try
            ' A global switch and the per-connection ReadIPFromDHCP setting can each turn the
            ' whole sync off before anything is read from the router.
            If Core_Base.NO_READ_DHCP_LEASE Then Exit Sub
            If MyConnection.ReadIPFromDHCP = False Then Exit Sub
            Dim LeaseToRemoveFromTik As New List(Of MTRI)
            ' API logging is suppressed only while the print command is sent, so the large lease
            ' listing does not flood the log; it is switched back on before the reply is read.
            MyTik.TemporaryNoWriteAPIlogs = True
            MyTik.Send("/ip/dhcp-server/lease/print", False)
            ' The proplist limits the reply to the fields parsed below, including the lease .id
            ' that every later set, make-static and remove command targets.
            MyTik.Send("=.proplist=.id,address,mac-address,active-address,client-id,server,host-name,comment,dynamic", True)
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim mtrData As New List(Of MTRI)
            ' Every ReadToEnd is followed by a Connected check, because a dropped link must stop
            ' the method instead of acting on a partial reply.
            Dim DHCP_List_object = MyTik.ReadToEnd(False)
            If MyTik.Connected = False Then
                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                Exit Sub
            End If
            ' Each reply sentence becomes one MTRI record, and its position in mtrData is the
            ' lease index i used by CheckList, SetDHCPrecordID and the conflict scans.
            For Each s In DHCP_List_object
                Dim MyLine = MTstackF.FindParams_DHCP2(s, Nothing)
                mtrData.Add(MyLine)
            Next
            ' CheckList collects the mtrData indices of leases that were tied to a user, which the
            ' third pass revisits per user.
            Dim CheckList As New List(Of Integer)()
            ' IsMatchFound(userIndex, ipMacIndex) marks user IP/MAC entries already confirmed by
            ' an existing lease. It has one row per user and 1000 columns, so entry indices 0 to
            ' 999 fit.
            Dim IsMatchFound(,) As Boolean = New Boolean(tmp_UsersArray.Count - 1, 999) {}
            ' Walks leases from last to first; each lease runs in its own Try, so an exception is
            ' logged and the loop moves on to the next lease.
            For i = mtrData.Count - 1 To 0 Step -1
                Try
                    ' When a stop is requested mid-pass, queued delayed commands are still flushed
                    ' before leaving, so work already decided is not lost.
                    If TemporaruStopActions Then
                        ProcessDelayed(DelayedCommandsToTik)
                        Exit Sub
                    End If
                    Dim LeasesForDeletion As New List(Of User)()
                    Dim MyRos = mtrData(i)
                    ' Leases whose numeric address is zero are skipped entirely.
                    If MyRos.address2 Then
                        Dim MAC_Address = MyRos.MAC_address
                        Dim MAC_Address2 = MACtoLong(MyRos.MAC_address)
                        ' Falls back to the alternate MAC field when the main one is shorter than
                        ' six characters. The numeric MAC form is recomputed from the same source
                        ' so both forms stay in step.
                        If MyRos.MAC.Length > 5 And MAC_Address.Length < 6 Then
                            MAC_Address = MyRos.MAC
                            MAC_Address2 = MACtoLong(MyRos.MAC)
                        End If
                        Dim address_ = MyRos.address
                        ' A lease without a usable configured address is judged by its active
                        ' address. A lease without a usable MAC, or one holding an address from
                        ' the server's own IP list, is left untouched.
                        If address_.Length < 6 Then address_ = MyRos.active_address
                        If MAC_Address.Length < 6 Then Continue For
                        If Back_MT_Controller.Parent.ServerIPList.IndexOf(address_) > -1 Then Continue For 'Skip server's IP
                        Dim mk_user_and_ip_indexLEASE_MAC As Integer = -1
                        Dim mk_user_index_and_ip_indexLEASE_MAC = -1
                        Dim mk_user_index_and_ip_indexLEASE_IP = -1
                        ' The MAC lookup runs only when the MAC converts to a nonzero number. Its
                        ' two trailing variables come back as the user's position in
                        ' tmp_UsersArray and the index of the matching entry in that user's IP_MAC
                        ' list, or stay -1.
                        If MAC_Address2 <> 0 Then FindUSRindexFromLeaseMAC2(MAC_Address2, MyConnection, True, -1, Core_Base.GetStartIndex(MyRos.Comment)(0), MyRos.Server, mk_user_and_ip_indexLEASE_MAC, mk_user_index_and_ip_indexLEASE_MAC)
                        ' The IP lookup sets its own entry index, which is compared below with the
                        ' MAC lookup's entry index to see whether both point at the same IP/MAC
                        ' pair.
                        Dim GetUserFromIP = FindUserFromIP3(MyRos.address2, Core_Base.GetStartIndex(MyRos.Comment)(0), True, -1, Nothing, UsersOnThisTik, mk_user_index_and_ip_indexLEASE_IP)
                        Dim GetUserFromMAC As User = Nothing
                        ' GetUserFromMAC stays Nothing unless the MAC lookup found a user
                        ' position.
                        If mk_user_and_ip_indexLEASE_MAC > -1 Then GetUserFromMAC = tmp_UsersArray(mk_user_and_ip_indexLEASE_MAC)
                        Dim eUserIP As User = Nothing
                        If Not IsNothing(GetUserFromIP) Then eUserIP = GetUserFromIP
                        'UPDATE 5.4.0 добавлена отмена действий DHCP при несовпадении пользователя несмотря на заполнение параметров IP-MAC
                        'UPDATE 5.4.1b исправлена ошибка при неправильной подстановке в функции FindUSRindexFromLeaseMAC2
                        Dim WrongUserFoundDHCP As Integer = -1
                        ' With both lookups hit, the lease is kept only when both name the same
                        ' user and the same IP_MAC entry. Two different users, or one user with
                        ' the lease's MAC and IP in two separate entries, both fall through to the
                        ' scramble below.
                        If Not IsNothing(GetUserFromMAC) And Not IsNothing(eUserIP) Then
                            If GetUserFromMAC.Autorize.ShortGUID <> eUserIP.Autorize.ShortGUID Then GoTo Iff5400
                            ' UPDATE 5.4.0 ищет пару лежащую по другим MAC и IP
                            If mk_user_index_and_ip_indexLEASE_MAC = mk_user_index_and_ip_indexLEASE_IP Then GoTo WrongUserFoundDHCPhtug
' Scramble path: the lease is recorded for the second pass and then moved off its current address.
Iff5400:
                            LeaseToRemoveFromTik.Add(MyRos) ' Добавляем в список на вырезание
                            Dim rand As Random = LeaseAddressRand

                            ' A dynamic lease is turned static first, so the address change
                            ' applied by the following set command can take effect.
                            If MyRos.Dynamic And MyRos.ID.Length > 0 Then
                                Dim tmpCMD1 As New List(Of String)
                                tmpCMD1.Add("/ip/dhcp-server/lease/make-static")
                                tmpCMD1.Add("=numbers=" & MyRos.ID)
                                MyTik.Send3(tmpCMD1)
                                Dim toNull = MyTik.ReadToEnd()
                                If MyTik.Connected = False Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                    Exit Sub
                                End If
                            End If
                            Dim tmpCMD As New List(Of String)
                            tmpCMD.Clear()
                            tmpCMD.Add("/ip/dhcp-server/lease/set")
                            tmpCMD.Add("=numbers=" & mtrData(i).ID)
                            ' Each octet comes from Next(1, 255), which yields 1 to 254, so a
                            ' scrambled address looks like 17.203.4.99. This frees the contested
                            ' address until the second pass reassigns or removes the lease.
                            tmpCMD.Add("=address=" & rand.Next(1, 255) & "." & rand.Next(1, 255) & "." & rand.Next(1, 255) & "." & rand.Next(1, 255))
                            MyTik.Send3(tmpCMD)
                            Dim Null9 = MyTik.ReadToEnd()
                            If MyTik.Connected = False Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                Exit Sub
                            End If
                            'UPDATE 5.4.6 более тщательный поиск чужих записей DHCP, ранее искали только по IP 
                            For ik = mtrData.Count - 1 To 0 Step -1
                                ' Scans every other lease for an IP or MAC belonging to either
                                ' user involved. Any such lease is recorded for the second pass
                                ' and scrambled the same way, so stale copies of the pair do not
                                ' survive.
                                If ik = i Then Continue For
                                Dim chk_this_DHCP = mtrData(ik)
                                If Not IsNothing(FindIPIndex(GetUserFromMAC, chk_this_DHCP.address2, False, "", -1, Nothing, False)) Or Not IsNothing(FindIPIndex(eUserIP, chk_this_DHCP.address2, False, "", -1, Nothing, False)) Or Not IsNothing(FindMACIndex(GetUserFromMAC, chk_this_DHCP.MAC_address2, -1)) Or Not IsNothing(FindMACIndex(eUserIP, chk_this_DHCP.MAC_address2, -1)) Then
                                    LeaseToRemoveFromTik.Add(chk_this_DHCP)
                                    Dim rand7 As Random = LeaseAddressRand
                                    If chk_this_DHCP.Dynamic And chk_this_DHCP.ID.Length > 0 Then
                                        tmpCMD.Clear()
                                        tmpCMD.Add("/ip/dhcp-server/lease/make-static")
                                        tmpCMD.Add("=numbers=" & chk_this_DHCP.ID)
                                        MyTik.Send3(tmpCMD)
                                        MyTik.ReadToEnd()
                                        If MyTik.Connected = False Then
                                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                            Exit Sub
                                        End If
                                    End If
                                    tmpCMD.Clear()
                                    tmpCMD.Add("/ip/dhcp-server/lease/set")
                                    tmpCMD.Add("=numbers=" & chk_this_DHCP.ID)
                                    tmpCMD.Add("=address=" & rand.Next(1, 255) & "." & rand.Next(1, 255) & "." & rand.Next(1, 255) & "." & rand.Next(1, 255))
                                    MyTik.Send3(tmpCMD)
                                    MyTik.ReadToEnd()
                                    If MyTik.Connected = False Then
                                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                        Exit Sub
                                    End If
                                End If
                            Next
                            Dim GUID = ""
WrongUserFoundDHCPhtug:
                        End If
                        ' Reached both after a scramble and when no conflict arose. Any lease tied
                        ' to at least one user is handled here and never reaches the removal code
                        ' below.
                        If Not IsNothing(GetUserFromMAC) Or Not IsNothing(eUserIP) Then
                            ' When only the IP lookup found a user, that user is adopted as the
                            ' lease owner, and its Ind value fills the user index used below.
                            If mk_user_and_ip_indexLEASE_MAC < 0 And Not IsNothing(GetUserFromIP) Then
                                mk_user_and_ip_indexLEASE_MAC = GetUserFromIP.Ind
                                GetUserFromMAC = GetUserFromIP
                            End If
                            ' Dial-in users whose group excludes DHCP and ARP must have no lease,
                            ' so their lease is removed.
                            If GetUserFromMAC.Autorize.DialIn And GetUserFromMAC.Billing.Group.NoDHCPandARPForPPP Then 'Remove from old DHCP table existed records but for some reason added 
                                GoTo RemoveDHCPrec
                            End If
                            ' The host name reported by the lease is copied onto the user's active
                            ' state, and the lease index is remembered for the third pass.
                            GetUserFromMAC.ActiveState.HostName = MyRos.HostName
                            CheckList.Add(i)
                            'UPDATE 4.1.9 - Не заполнялся КЛИЕНТЫ\IP и MAC адреса
                            Dim TmpIP_MAC_info = FindIndexCore.FindIPIndex2(GetUserFromMAC, MyRos.address2, -1)
                            ' If the user has no entry for this address, a blank IP_MAC_Info is
                            ' used so the steps below can read and write it without null checks.
                            If IsNothing(TmpIP_MAC_info) Then TmpIP_MAC_info = New Settings.IP_MAC_Info("", "", 0, "", 0L, Nothing)
                            If Not GetUserFromMAC.Autorize.DialIn Then
                                ' Links the entry to this lease: its ID, the connection GUID and
                                ' its mtrData index.
                                TmpIP_MAC_info.SetDHCPrecordID(MyRos.ID, MyConnection.GUID, i)
                                'UPDATE 5.3.9 - Не переписывается MAC на WEB сгенерированное
                                If (TmpIP_MAC_info.Comment.StartsWith("[WEB") And String.IsNullOrEmpty(TmpIP_MAC_info.MAC)) OrElse ((GetUserFromMAC.Billing.Group.GetUsersFirstMAC And Not TmpIP_MAC_info.FirstMACwasObtained Or GetUserFromMAC.ActiveState.SingleMACimport) And String.IsNullOrEmpty(TmpIP_MAC_info.MAC)) Then
                                    TmpIP_MAC_info.MAC = MAC_Address.ToLower()
                                    'UPDATE 4.4.9 More exact MAC writing in DHCP bind
                                    TmpIP_MAC_info.FirstMACwasObtained = True
                                    GetUserFromMAC.ActiveState.SingleMACimport = False
                                End If
                                Dim dhcp_address_arp As Settings.IP_MAC_Info = Nothing
                                ' WrongUserFoundDHCP is passed into FindIPIndex and afterwards
                                ' serves as the IP_MAC entry index. The lookup runs only when a
                                ' user position is known, so in other cases the index stays -1.
                                If mk_user_and_ip_indexLEASE_MAC > -1 And WrongUserFoundDHCP < 0 Then dhcp_address_arp = FindIndexCore.FindIPIndex(GetUserFromMAC, MyRos.address2, True, "", WrongUserFoundDHCP, Nothing, False)
                                ' No entry of this user holds the lease address, so the lease is
                                ' recorded for the second pass and moved to a random address, as
                                ' in the conflict path.
                                If WrongUserFoundDHCP < 0 Then
                                    LeaseToRemoveFromTik.Add(MyRos)
                                    Dim rand7 As Random = LeaseAddressRand
                                    Dim tmpCMD1 As New List(Of String)
                                    Dim Null As List(Of String)
                                    ' make-static is sent only when the lease has an ID, since the
                                    ' command is addressed by that ID.
                                    If MyRos.ID.Length > 0 Then
                                        tmpCMD1.Add("/ip/dhcp-server/lease/make-static")
                                        tmpCMD1.Add("=numbers=" & MyRos.ID)
                                        MyTik.Send3(tmpCMD1)
                                        Null = MyTik.ReadToEnd()
                                    End If
                                    If MyTik.Connected = False Then
                                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                        Exit Sub
                                    End If
                                    tmpCMD1.Clear()
                                    tmpCMD1.Add("/ip/dhcp-server/lease/set")
                                    tmpCMD1.Add("=numbers=" & MyRos.ID)
                                    tmpCMD1.Add("=address=" & rand7.Next(1, 255) & "." & rand7.Next(1, 255) & "." & rand7.Next(1, 255) & "." & rand7.Next(1, 255))
                                    MyTik.Send3(tmpCMD1)
                                    Null = MyTik.ReadToEnd()
                                    If MyTik.Connected = False Then
                                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                        Exit Sub
                                    End If
                                Else
                                    'Mark record as OK and maching
                                    IsMatchFound(mk_user_and_ip_indexLEASE_MAC, WrongUserFoundDHCP) = True
                                    ' The desired comment is the user's comment plus the marker
                                    ' suffix that later identifies leases created by this code.
                                    Dim e_comment = GetComment(GetUserFromMAC) & " (MikroBill)"
                                    If WrongUserFoundDHCP < 0 Then WrongUserFoundDHCP = 0
                                    ' Despite its name, is_comments_ok is True when the lease
                                    ' comment differs and must be rewritten. It is forced to False
                                    ' when the lease comment has an encoding problem, so such
                                    ' leases are not rewritten on every pass just because the text
                                    ' cannot be compared.
                                    Dim is_comments_ok = MyRos.Comment <> e_comment
                                    If is_comments_ok Then If MyRos.CommentEncodeProblem Then is_comments_ok = False
                                    ' With a valid MAC on the user's entry, the lease is fully
                                    ' aligned to it. Otherwise only the comment is fixed, the
                                    ' client-id is cleared, and the loop moves to the next lease.
                                    If dhcp_address_arp.IsCorrectMAC Then
                                        'если пара уже нашли проверяем, ели не нашли верифицируем отложенной очередью.
                                        Dim NewServerDHCP = GetDHCP_Server(GetUserFromMAC, MyConnection)
                                        Dim NewClientID = "" 'Set ClientID for DHCP, DO NOT REMOVE or change this					
                                        ' With UseClientID the expected client-id is "1:" followed
                                        ' by the entry MAC, for example "1:aa:bb:cc:dd:ee:ff";
                                        ' without it an empty client-id is expected.
                                        If GetUserFromMAC.Billing.Group.UseClientID Then NewClientID = "1:" & dhcp_address_arp.MAC
                                        ' A full rewrite is triggered by any mismatch in MAC,
                                        ' address (when the lease has address text), server,
                                        ' comment or client-id. And binds tighter than Or, so the
                                        ' address test needs both of its parts. For example,
                                        ' server "dhcp1" on the lease against "dhcp2" from
                                        ' GetDHCP_Server forces the set.
                                        If dhcp_address_arp.MAC_Upper <> MAC_Address Or dhcp_address_arp.IP_INT <> MyRos.address2 And MyRos.address.Length > 5 Or MyRos.Server <> NewServerDHCP Or is_comments_ok Or NewClientID <> MyRos.ClientID Then
                                            'Clear DHCP lease with the same IP but different MAC
                                            For pp = 0 To mtrData.Count - 1
                                                ' Before the lease takes the entry IP, the first
                                                ' other lease already holding that IP is queued for
                                                ' removal. This is skipped when the entry IP is
                                                ' zero.
                                                If mtrData(pp).address2 = dhcp_address_arp.IP_INT And GetUserFromMAC.Autorize.IP_MAC(WrongUserFoundDHCP).IP_INT <> 0 Then
                                                    If pp <> i Then
                                                        Dim tmp1 As New StringBuilder
                                                        tmp1.Append(ReturnWithLen("/ip/dhcp-server/lease/remove"))
                                                        ' ReturnWithLen encodes each API word with its
                                                        ' length prefix, and the trailing Chr(0) is the
                                                        ' empty word that ends a sentence, so the
                                                        ' StringBuilder is a complete sentence ready to
                                                        ' send.
                                                        tmp1.Append(ReturnWithLen("=numbers=" & mtrData(pp).ID) & Chr(0))
                                                        DelayedCommandsToTik.Add(tmp1)
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                            ' A dynamic lease is made static first so the
                                            ' following set with new address, server and MAC
                                            ' sticks.
                                            If MyRos.Dynamic And MyRos.ID.Length > 0 Then
                                                Dim tmpCMD1 As New List(Of String)
                                                tmpCMD1.Add("/ip/dhcp-server/lease/make-static")
                                                tmpCMD1.Add("=numbers=" & MyRos.ID)
                                                MyTik.Send3(tmpCMD1)
                                                MyTik.ReadToEnd()
                                                If MyTik.Connected = False Then
                                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                                    Exit Sub
                                                End If
                                            End If
                                            ' One set command writes comment, address, server, MAC
                                            ' and client-id together. The client-id is set
                                            ' explicitly or cleared, matching the UseClientID
                                            ' setting.
                                            Dim tmpCMD As New List(Of String)
                                            tmpCMD.Add("/ip/dhcp-server/lease/set")
                                            tmpCMD.Add("=numbers=" & MyRos.ID)
                                            tmpCMD.Add("=comment=" & e_comment)
                                            tmpCMD.Add("=address=" & dhcp_address_arp.IP)
                                            tmpCMD.Add("=server=" & NewServerDHCP)
                                            tmpCMD.Add("=mac-address=" & dhcp_address_arp.MAC)
                                            If GetUserFromMAC.Billing.Group.UseClientID Then
                                                tmpCMD.Add("=client-id=1:" & dhcp_address_arp.MAC)
                                            Else
                                                tmpCMD.Add("=client-id=")
                                            End If
                                            MyTik.Send3(tmpCMD)
                                            MyTik.ReadToEnd()
                                            If MyTik.Connected = False Then
                                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                                Exit Sub
                                            End If
                                        End If
                                    Else 'Only verify comments, if unknow MAC or empt IP.
                                        ' Without a valid entry MAC, only the comment is rewritten
                                        ' when it differs, and client-id is cleared with it.
                                        If e_comment <> MyRos.Comment Then
                                            Dim tmpCMD As New List(Of String)
                                            tmpCMD.Add("/ip/dhcp-server/lease/set")
                                            tmpCMD.Add("=numbers=" & MyRos.ID)
                                            tmpCMD.Add("=comment=" & e_comment)
                                            tmpCMD.Add("=client-id=")
                                            MyTik.Send3(tmpCMD)
                                            MyTik.ReadToEnd()
                                            If MyTik.Connected = False Then
                                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                                Exit Sub
                                            End If
                                        End If
                                        Continue For
                                    End If
                                    ' Repeats the comment rewrite when is_comments_ok is still
                                    ' True.
                                    If is_comments_ok Then
                                        Dim tmpCMD As New List(Of String)
                                        tmpCMD.Add("/ip/dhcp-server/lease/set")
                                        tmpCMD.Add("=numbers=" & MyRos.ID)
                                        tmpCMD.Add("=comment=" & e_comment)
                                        MyTik.Send3(tmpCMD)
                                        MyTik.ReadToEnd()
                                        If MyTik.Connected = False Then
                                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                            Exit Sub
                                        End If
                                    End If

                                    ' With UseClientID, the lease client-id is brought to "1:"
                                    ' plus the entry MAC, or cleared when that MAC is not valid.
                                    If GetUserFromMAC.Billing.Group.UseClientID Then
                                        ' UPDATE 4.1.5 Добавлено чтение client-id из записи DHCP для построения скриптов активации/деактивации тарифа
                                        If dhcp_address_arp.IsCorrectMAC Then
                                            If "1:" & dhcp_address_arp.MAC <> MyRos.ClientID Then
                                                Dim tmpCMD2 As New List(Of String)
                                                tmpCMD2.Add("/ip/dhcp-server/lease/set")
                                                tmpCMD2.Add("=numbers=" & MyRos.ID)
                                                tmpCMD2.Add("=client-id=1:" & dhcp_address_arp.MAC)
                                                MyTik.Send3(tmpCMD2)
                                                MyTik.ReadToEnd()
                                                If MyTik.Connected = False Then
                                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                                    Exit Sub
                                                End If
                                            End If
                                        Else
                                            Dim tmpCMD2 As New List(Of String)
                                            tmpCMD2.Add("/ip/dhcp-server/lease/set")
                                            tmpCMD2.Add("=numbers=" & MyRos.ID)
                                            tmpCMD2.Add("=client-id=")
                                            MyTik.Send3(tmpCMD2)
                                            Dim toNull = MyTik.ReadToEnd()
                                            If MyTik.Connected = False Then
                                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                                Exit Sub
                                            End If
                                            Dim ct As String = ""
                                        End If
                                    End If
                                End If
                            End If
                            ' An owned lease never falls through to the removal step below.
                            Continue For
                        End If
                        ' A lease tied to no user is removed only if its comment carries the
                        ' marker suffix or a pipe, so leases not created by this code are left
                        ' alone.
                        If Not (MyRos.Comment.Contains("(MikroBill)") Or MyRos.Comment.Contains("|")) Then Continue For
' Shared removal step, also reached directly for dial-in users that must have no lease.
RemoveDHCPrec:
                        Dim RemoveCMD As New List(Of String)
                        RemoveCMD.Add("/ip/dhcp-server/lease/remove")
                        RemoveCMD.Add("=numbers=" & MyRos.ID)
                        MyTik.Send3(RemoveCMD)
                        MyTik.ReadToEnd()
                        If MyTik.Connected = False Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                            Exit Sub
                        End If
                    End If
                Catch ex As Exception
                    ' An error on one lease is logged, and the loop continues with the next one.
                    Core_Base.ErrorToLog(ex)
                End Try
            Next
            ' Second pass over scrambled leases: a lease is given back the IP of the user owning
            ' its MAC when one is found, and removed otherwise. The same lease can be listed more
            ' than once, since both the conflict scan and the no-entry path add it.
            For i = LeaseToRemoveFromTik.Count - 1 To 0 Step -1                                                                        'Проверка IP адресов полученных по DHCP
                Dim MAC_Address = LeaseToRemoveFromTik(i).MAC_address
                Dim MAC_Address2 = MACtoLong(LeaseToRemoveFromTik(i).MAC_address)
                ' Same MAC fallback as in the first pass, so the owner is looked up by the same
                ' MAC value.
                If LeaseToRemoveFromTik(i).MAC.Length > 5 And MAC_Address.Length < 6 Then
                    MAC_Address = LeaseToRemoveFromTik(i).MAC
                    MAC_Address2 = MACtoLong(LeaseToRemoveFromTik(i).MAC)
                End If
                ' A MAC that converts to zero skips the lease entirely; it keeps its scrambled
                ' address.
                If MAC_Address2 Then
                    Dim mk_user_index_and_ip_indexLEASE_MAC1 As Integer = -1
                    ' Unlike the first pass, the user object comes from the return value, and the
                    ' entry index arrives in the last argument.
                    Dim GetUserFromMAC = FindUSRindexFromLeaseMAC2(MAC_Address2, MyConnection, True, -1, Core_Base.GetStartIndex(LeaseToRemoveFromTik(i).Comment)(0), LeaseToRemoveFromTik(i).Server, Nothing, mk_user_index_and_ip_indexLEASE_MAC1)
                    If mk_user_index_and_ip_indexLEASE_MAC1 > -1 Then
                        Dim tmpCMD3 As New List(Of String)
                        tmpCMD3.Add("/ip/dhcp-server/lease/set")
                        tmpCMD3.Add("=numbers=" & LeaseToRemoveFromTik(i).ID)
                        ' Restores the address stored in the owner's matched IP_MAC entry.
                        tmpCMD3.Add("=address=" & GetUserFromMAC.Autorize.IP_MAC(mk_user_index_and_ip_indexLEASE_MAC1).IP)
                        MyTik.Send3(tmpCMD3)
                        Dim Null = MyTik.ReadToEnd()
                        If MyTik.Connected = False Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                            Exit Sub
                        End If
                        ' If the set call returned any lines, the lease is removed instead of
                        ' being left in place.
                        If Null.Count > 0 Then
                            tmpCMD3.Clear()
                            tmpCMD3.Add("/ip/dhcp-server/lease/remove")
                            tmpCMD3.Add("=numbers=" & LeaseToRemoveFromTik(i).ID)
                            MyTik.Send3(tmpCMD3)
                            Null = MyTik.ReadToEnd()
                            If MyTik.Connected = False Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                                Exit Sub
                            End If
                        End If
                        Dim toNull1 = ""
                    Else
                        ' No owner entry matched the MAC, so the scrambled lease is deleted.
                        Dim tmpCMD3 As New List(Of String)
                        tmpCMD3.Add("/ip/dhcp-server/lease/remove")
                        tmpCMD3.Add("=numbers=" & LeaseToRemoveFromTik(i).ID)
                        MyTik.Send3(tmpCMD3)
                        Dim Null = MyTik.ReadToEnd()
                        If MyTik.Connected = False Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace)
                            Exit Sub
                        End If
                        Dim toNull3 = ""
                    End If
                End If
            Next
            Dim max_i = tmp_UsersArray.Count - 1                                                                             'Добавляем IP адреса пользователя в DHCP пул

            ' Third pass, per user from last to first. Users not linked to this connection and
            ' dial-in users are skipped, and a stop request flushes the delayed commands and
            ' leaves.
            For i = tmp_UsersArray.Count - 1 To 0 Step -1
                Dim eUser = tmp_UsersArray(i)
                If eUser.Billing.LinkedToTik3(MyConnection) = False Then Continue For
                If eUser.Autorize.DialIn Then Continue For
                If TemporaruStopActions Then
                    ProcessDelayed(DelayedCommandsToTik)
                    Exit Sub
                End If
                Dim client_name As String
                ' Builds the comment the lease of this user is expected to carry: an optional
                ' tariff name with a backslash, the client, two spaces, the marker, a pipe, then
                ' the user index. For user 7 with tariff "Base" and client "c1" this gives
                ' "Base\c1  (MikroBill)|7".
                If eUser.Billing.Tarif.Name.Length > 0 Then
                    client_name = eUser.Billing.Tarif.Name & "\" & eUser.Autorize.Client & "  (MikroBill)|" & i
                Else
                    client_name = eUser.Autorize.Client & "  (MikroBill)|" & i
                End If
                ' Revisits only leases that the first pass tied to some user.
                For Each dx In CheckList
                    ' Indices outside the parsed lease list are skipped.
                    If dx > mtrData.Count - 1 Then
                        Continue For
                    End If
                    Dim MAC_Upper = ""
                    If dx > mtrData.Count - 1 Then
                        GoTo Next_User
                    End If
                    ' Prefers the alternate MAC field when it is long enough and compares in
                    ' lowercase; a MAC shorter than six characters is skipped.
                    MAC_Upper = mtrData(dx).MAC_address
                    Dim MAC_Address2 = mtrData(dx).MAC2
                    If mtrData(dx).MAC.Length > 5 Then MAC_Upper = mtrData(dx).MAC
                    MAC_Upper = MAC_Upper.ToLower()
                    If MAC_Upper.Length < 6 Then Continue For
                    ' GetMACid2 gives the index of this user's IP_MAC entry with the lease's
                    ' numeric MAC, or -1 when the user does not own that MAC.
                    Dim GetMACid = eUser.Autorize.GetMACid2(MAC_Address2)
                    If (mtrData.Count < dx) Then Continue For
                    ' A lease is treated as this user's when the user owns its MAC or its comment
                    ' equals the expected comment exactly.
                    If GetMACid > -1 Or mtrData(dx).Comment = client_name Then 'Check if record exist
                        ' A dynamic lease is queued for make-static when the tariff requires
                        ' static MACs only. It is also queued when the user's DropDynamicMAC flag
                        ' is set; that flag is cleared at once, so it acts only once.
                        If ((eUser.Billing.Tarif.Name.Length > 0) AndAlso (mtrData(dx).Dynamic And eUser.Billing.Tarif.MakeStaticMACOnly)) OrElse (eUser.Billing.DropDynamicMAC And mtrData(dx).Dynamic) Then
                            eUser.Billing.DropDynamicMAC = False
                            Dim tmp As New StringBuilder
                            If mtrData(dx).ID.Length > 0 Then
                                tmp.Append(ReturnWithLen("/ip/dhcp-server/lease/make-static"))
                                tmp.Append(ReturnWithLen("=numbers=" & mtrData(dx).ID) & Chr(0))
                                DelayedCommandsToTik.Add(tmp)
                            End If
                        End If
                        If GetMACid > -1 Then
                            ' Same inverted meaning as in the first pass: True when the lease
                            ' comment differs and is readable.
                            Dim is_comments_ok = mtrData(dx).Comment <> client_name
                            If is_comments_ok Then If mtrData(dx).CommentEncodeProblem Then is_comments_ok = False
                            ' Precedence makes this address mismatch, or (comment mismatch while
                            ' the MAC equals the entry MAC), or server differing from the group's
                            ' DHCP server.
                            If mtrData(dx).address <> eUser.Autorize.IP_MAC(GetMACid).IP Or is_comments_ok And MAC_Upper = eUser.Autorize.IP_MAC(GetMACid).MAC Or mtrData(dx).Server <> eUser.Billing.Group.DHCP_Server Then
                                ' Only a single-host entry qualifies; an empty IP or a subnet
                                ' containing "/" is never pinned to a lease.
                                If eUser.Autorize.IP_MAC(GetMACid).IP.Length > 0 And Not eUser.Autorize.IP_MAC(GetMACid).IP.Contains("/") Then
                                    If mtrData(dx).Dynamic And mtrData(dx).ID.Length > 0 Then
                                        Dim tmpSet As New StringBuilder
                                        tmpSet.Append(ReturnWithLen("/ip/dhcp-server/lease/make-static"))
                                        tmpSet.Append(ReturnWithLen("=numbers=" & mtrData(dx).ID) & Chr(0))
                                        ' The make-static command goes to the shared action stack
                                        ' with the entry attached, rather than to the local
                                        ' delayed list.
                                        Dim R As New DelayedAction2(tmpSet, eUser.Autorize.IP_MAC(GetMACid), DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Add)
                                        AddToActionStack(R, Back_MT_Controller.Parent)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                ' Walks the user's IP_MAC entries to find pairs that no existing lease confirmed
                ' in the first pass.
                For ipx = eUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim get_ip_mac = eUser.Autorize.IP_MAC(ipx)
                    If IsMatchFound.GetLength(0) > i Then
                        Dim is_MatchFound = IsMatchFound(i, ipx)
                        'проверить и записать в DHCP-таблице или очереди
                        If get_ip_mac.IsCorrectMAC And get_ip_mac.IsCorrectIP And Not is_MatchFound And get_ip_mac.MAC.Length > 10 Then
                            ' Clears the entry's lease ID and sets index -1 for this connection,
                            ' so nothing points at a lease that does not exist.
                            get_ip_mac.SetDHCPrecordID("", MyConnection.GUID, -1)
                            ' Dial-in users whose group excludes DHCP and ARP get no lease record.
                            If eUser.Autorize.DialIn And eUser.Billing.Group.NoDHCPandARPForPPP Then
                                ' Skip writing DHCP на PPP если не нужно
                            Else
                                ' Queues a DHCPrecordID Add action for the entry on the shared
                                ' action stack, which creates the lease later.
                                Dim R7 As New DelayedAction2(Nothing, get_ip_mac, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Add)
                                AddToActionStack(R7, Back_MT_Controller.Parent)
                            End If
                        End If
                    End If
                Next
Next_User:
            Next
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
        ' Reached after a normal finish or a caught exception, so queued removals and make-static
        ' commands are sent in one batch at the end.
        ProcessDelayed(DelayedCommandsToTik)
    End Sub
End Class
End Namespace
