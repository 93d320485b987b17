' Processes NetFlow version 5 packets handed in as byte arrays, matches each flow record's
' addresses to billing users, and turns byte counts into per-user traffic, speed, activity and
' flow rows. FillIPRange must run first: it builds UsersIPs, a list of user addresses sorted by
' IP_INT, which ProcessPacket binary-searches with FastFindUSRindexFromIP under the UsersIPs lock
' before falling back to FindIndexCore. ProcessPacket decodes each 48-byte record and calls
' ProcessFlow once for each side that belongs to a user, as outgoing when the user is the source
' and incoming when the user is the destination. ProcessFlow updates speed and billing, then
' either queues one SQL INSERT per flow in Flow_Stack, handed to BG_Worker.FlowWriterObj about
' every 10 seconds, or merges the flow into the address's LastMinuteFlow2 list, kept sorted by
' FlowUNIQ and searched with FastFindLastMinuteFlow_Core.
Imports MikroBILL.Settings

Namespace ZentaLia
    Friend Class FlowMonitor

        ''' <summary>
        ''' Holds a pair of Long bounds, IP1 and IP2; instances of it are what MyIPRange stores.
        ''' </summary>
        Friend Class MyIPRangeInfo
            Friend IP1 As Long
            Friend IP2 As Long
            Sub New(ByVal IP1_ As Long, ByVal IP2_ As Long)
                IP1 = IP1_
                IP2 = IP2_
            End Sub
        End Class

        ''' <summary>
        ''' Owner that supplies MyConnection; ProcessFlow also passes it to ProcessMoney2 and
        ''' AddToActionStack.
        ''' </summary>
        Friend Property Parent As MikroTikObjects
        Friend Property Reconnect As Boolean = False
        ''' <summary>
        ''' Place weights for the first three address bytes in the UsrIp2 value that ProcessPacket
        ''' builds from a record's four address bytes; Octet2 weights the third byte and the fourth
        ''' byte is added unweighted.
        ''' </summary>
        Dim Octet0 As Long = 16581375
        Dim Octet1 As Long = 65025
        Dim Octet2 As Long = 255
        Dim LastReCreateConnectionToDB As DateTime = DateTime.MinValue
        ''' <summary>
        ''' Set to Now each time a version 5 packet is accepted by ProcessPacket.
        ''' </summary>
        Friend LastPacketReseaved As DateTime = DateTime.MinValue
        Public udpClient As System.Net.Sockets.UdpClient
        Dim EtalonDate As DateTime = New DateTime().AddYears(1969)
        Dim PrevTable As String = ""
        Friend LastRefUsrIPRanges As DateTime = DateTime.MinValue
        Friend MyIPRange As New List(Of MyIPRangeInfo)
        ''' <summary>
        ''' Cap on entries in one IP_MAC_Info's LastMinuteFlow2 list; FillIPRange recomputes it from
        ''' settings and ProcessFlow trims any list that grows past it.
        ''' </summary>
        Dim MaxFlows As Integer = 20480
        ''' <summary>
        ''' User addresses sorted ascending by IP_INT, rebuilt by FillIPRange and binary-searched by
        ''' FastFindUSRindexFromIP; the rebuild and the lookups in ProcessPacket each hold a lock on
        ''' this list.
        ''' </summary>
        Dim UsersIPs As New List(Of IP_DATA)
        ''' <summary>
        ''' Connection captured by FillIPRange from Parent; the fallback lookup in ProcessPacket
        ''' searches only this connection.
        ''' </summary>
        Dim MyConnection As Connection = Nothing
        ''' <summary>
        ''' Time of the last hand-off of Flow_Stack to the background writer; it starts at
        ''' construction time, so the first hand-off comes about 10 seconds after that.
        ''' </summary>
        Friend LastWriteFastFlow As DateTime = Now

        ''' <summary>
        ''' Rebuilds UsersIPs from the users linked to this connection. When Parent has no
        ''' connection it exits without touching UsersIPs, so lookups keep using the previous list.
        ''' Addresses are gathered into a local list and the shared list is replaced only after
        ''' sorting, inside one lock, so ProcessPacket never searches a partly built or unsorted
        ''' list.
        ''' </summary>
        Public Sub FillIPRange()
            Try
                Dim MyList As New List(Of IP_DATA)
                MyConnection = Parent.MyConnection
                If IsNothing(MyConnection) Then Exit Sub
                ' A LastRefUsrIPRanges later than Now is reset to Now; an earlier value is left
                ' unchanged.
                If (LastRefUsrIPRanges - Now).TotalSeconds > 0 Then LastRefUsrIPRanges = Now
                ' Example: FlowCollectorTime 3 with AutoResolveHostsInFlow on gives 20480 * 3 * 10
                ' = 614400 entries. FlowCollectorTime 0 gives 0, but ProcessFlow then writes rows
                ' directly and never consults the cap.
                MaxFlows = (20480 * MyParams.FlowCollectorTime) * If(MyParams.AutoResolveHostsInFlow, 10, 1)
                Dim LST As New List(Of User)
                ' Iterates a copy of UsersArray's references, so users added or removed meanwhile
                ' do not disturb the loop.
                LST.AddRange(UsersArray)
                For USRi As Integer = LST.Count - 1 To 0 Step -1
                    Try
                        Dim USR As User = LST(USRi)
                        ' Only users linked to this router's connection are indexed.
                        If USR.Billing.LinkedToTik3(MyConnection, False) Then
                            For IPMACi As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                                If USR.Autorize.IP_MAC(IPMACi).IP.Length > 6 Then
                                    ' With no additional IPs the entry is indexed by its own
                                    ' address; otherwise the else branch indexes each value of
                                    ' AdditionalIPs3 and not the main IP.
                                    If USR.Autorize.IP_MAC(IPMACi).AdditionalIPs.Count = 0 Then

                                        If USR.Autorize.IP_MAC(IPMACi).IsCorrectIP Then
                                            MyList.Add(New IP_DATA(USR.Autorize.IP_MAC(IPMACi).IP_INT, USR.Autorize.IP_MAC(IPMACi)))
                                        Else
                                            ' When the stored IP is not valid, a connected dial-in
                                            ' user is indexed by its PPP address instead; a zero
                                            ' PPP_IP_INT means none and is skipped.
                                            If USR.Autorize.DialIn Then
                                                If USR.Autorize.IP_MAC(IPMACi).Connected Then
                                                    If USR.Autorize.IP_MAC(IPMACi).PPP_IP_INT <> 0 Then
                                                        MyList.Add(New IP_DATA(USR.Autorize.IP_MAC(IPMACi).PPP_IP_INT, USR.Autorize.IP_MAC(IPMACi)))
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        For AIPi As Integer = USR.Autorize.IP_MAC(IPMACi).AdditionalIPs3.Count - 1 To 0 Step -1
                                            MyList.Add(New IP_DATA(USR.Autorize.IP_MAC(IPMACi).AdditionalIPs3(AIPi), USR.Autorize.IP_MAC(IPMACi)))
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure on one user is logged, and the scan continues with the next
                        ' user.
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                LST.Clear()
                LST = Nothing

                Try
                    ' Sorts through an index array: each SortArr keeps a position in MyList and
                    ' its key, and UsersIPs is then filled in key order. An empty MyList gives a
                    ' zero-length array and simply clears UsersIPs.
                    Dim SortItems(MyList.Count - 1) As SortArr
                    For i As Integer = 0 To MyList.Count - 1
                        SortItems(i) = New SortArr
                        SortItems(i).id = i
                        SortItems(i).val_int3 = MyList(i).IP_INT
                    Next
                    ' Keys are compared as numbers, so the resulting order agrees with the
                    ' less-than comparisons in FastFindUSRindexFromIP.
                    Array.Sort(SortItems, Function(a, b) Decimal.Compare(a.val_int3, b.val_int3))
                    SyncLock UsersIPs
                        UsersIPs.Clear()
                        For i As Integer = 0 To SortItems.Length - 1
                            UsersIPs.Add(MyList(SortItems(i).id))
                        Next
                    End SyncLock
                Catch ex1 As Exception
                    ErrorToLog(ex1, "", False, False, False)
                End Try
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Binary search of UsersIPs for IP_INT over StartPos..EndPos inclusive, returning the
        ''' matching IPobj or Nothing; the caller must hold the UsersIPs lock on a list sorted
        ''' ascending. Each step tests the middle and the entry after it, then recurses on one half.
        ''' Example with keys 10,20,30,40,50 and target 45: (0,4) tests 30 and 40 and goes to (2,4);
        ''' that tests 40 and 50 and goes to (3,4); the scan finds nothing.
        ''' </summary>
        Private Function FastFindUSRindexFromIP(ByVal IP_INT As Integer, ByVal StartPos As Integer, ByVal EndPos As Integer) As IP_MAC_Info
            Dim LastCenter As Integer = -1
            Try
                Dim Dst As Integer = EndPos - StartPos
                If Dst > 1 Then
                    ' Floor of the halved sum; for example, StartPos 3 and EndPos 8 give center 5.
                    LastCenter = Math.Floor((EndPos + StartPos) / 2)

                    If UsersIPs(LastCenter).IP_INT = IP_INT Then
                        Return UsersIPs(LastCenter).IPobj
                    ElseIf UsersIPs.Count > LastCenter + 1 Then
                        If UsersIPs(LastCenter + 1).IP_INT = IP_INT Then
                            Return UsersIPs(LastCenter + 1).IPobj
                        End If
                    End If
                    ' Because Dst is at least 2 here, the center lies strictly inside the range,
                    ' so each recursive range is smaller and the recursion ends in the scan
                    ' branch.
                    If UsersIPs(LastCenter).IP_INT < IP_INT Then
                        Return FastFindUSRindexFromIP(IP_INT, LastCenter, EndPos)
                    Else
                        Return FastFindUSRindexFromIP(IP_INT, StartPos, LastCenter)
                    End If
                Else
                    ' Also covers an empty list: EndPos -1 gives no iterations, and the bounds
                    ' check keeps indexes inside the list.
                    For i As Integer = StartPos To EndPos
                        If i >= 0 AndAlso i < UsersIPs.Count AndAlso UsersIPs(i).IP_INT = IP_INT Then
                            Return UsersIPs(i).IPobj
                        End If
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' SQL INSERT rows waiting for hand-off to BG_Worker.FlowWriterObj; every add and removal
        ''' happens under a lock on this list.
        ''' </summary>
        Friend Flow_Stack As New List(Of String)
        Friend LastDay As Integer = -1


        ''' <summary>
        ''' Decodes one NetFlow packet; only version 5, a 24-byte header followed by 48-byte
        ''' records, is processed. For each record both addresses are looked up among users, and
        ''' ProcessFlow is called for each side that belongs to one. Port and byte-count fields are
        ''' byte-swapped in place inside Message, so the caller's array is changed.
        ''' </summary>
        Friend Sub ProcessPacket(ByVal Message() As Byte)
            Try
                Try
                    ' Messages under 48 bytes are dropped; a Nothing Message raises inside this
                    ' Try and also exits quietly.
                    If Message.Length < 48 Then Exit Sub
                Catch
                    Exit Sub
                End Try
                Dim VerOctet1 As Long = 0
                Dim VerOctet2 As Long = 0
                Dim CountOctet1 As Long = 0
                Dim CountOctet2 As Long = 0
                Dim NetFlowVer As Long = 0
                Dim FlowCount As Long = 0

                Try
                    VerOctet1 = Message(0)
                    VerOctet2 = Message(1)
                    CountOctet1 = Message(2)
                    CountOctet1 = Message(3)

                    ' Version is byte 0 times 10 plus byte 1: the big-endian header bytes 00 05
                    ' give 0 * 10 + 5 = 5, and 00 09 give 9.
                    NetFlowVer = VerOctet1 * 10 + VerOctet2
                    FlowCount = CountOctet1 * 10 + CountOctet2
                Catch ex2 As Exception
                    ErrorToLog(ex2, "VerOctet1 = " & Message(0) & ", VerOctet2 = " & Message(1) & ", CountOctet1 = " & Message(2) & ", CountOctet2 = " & Message(3), False, False, False)
                    Exit Sub
                End Try

                ' LastFlowRecieved, LastPacketReseaved and FlowVerErr record that valid version 5
                ' data is arriving.
                If NetFlowVer = 5 Then
                    LastFlowRecieved = Now
                    LastPacketReseaved = Now
                    FlowVerErr = False

                    ' The loop is bounded by the message length; a trailing record shorter than 48
                    ' bytes ends processing of the whole packet.
                    For i As Integer = 24 To Message.Length - 1 Step 48
                        Try
                            If Message.Length < i + 48 Then Exit Sub
                            Dim RouterFlowLast As UInt32
                            Dim SourceIP As Integer
                            Dim DestinationIP As Integer
                            Dim SourcePort As Integer
                            Dim DestinationPort As Integer
                            Dim ProtocolAndDirection As Byte
                            Dim ISIN As Boolean
                            Dim DestIPng As User
                            Dim SourceIPng As User
                            Dim SourceIPRes As IP_MAC_Info
                            Dim DestIPRes As IP_MAC_Info

                            Try
                                ' Source and destination come from record offsets 0 and 4, read by
                                ' BitConverter in the machine's byte order without swapping; these
                                ' Integers are compared directly with the IP_INT keys in UsersIPs.
                                SourceIP = BitConverter.ToInt32({Message(i), Message(i + 1), Message(i + 2), Message(i + 3)}, 0)
                                DestinationIP = BitConverter.ToInt32({Message(i + 4), Message(i + 5), Message(i + 6), Message(i + 7)}, 0)
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                                Continue For
                            End Try

                            SourceIPng = Nothing
                            DestIPng = Nothing
                            SourceIPRes = Nothing
                            DestIPRes = Nothing
                            ' Both lookups run under one lock on UsersIPs, so FillIPRange cannot
                            ' replace the list during them; a found IP_MAC_Info yields its owning
                            ' user through Parent.
                            SyncLock UsersIPs
                                SourceIPRes = FastFindUSRindexFromIP(SourceIP, 0, UsersIPs.Count - 1)
                                If Not IsNothing(SourceIPRes) Then
                                    SourceIPng = SourceIPRes.Parent
                                End If
                                DestIPRes = FastFindUSRindexFromIP(DestinationIP, 0, UsersIPs.Count - 1)
                                If Not IsNothing(DestIPRes) Then
                                    DestIPng = DestIPRes.Parent
                                End If
                            End SyncLock

                            ' When neither side is in the index, FindIndexCore.FindUserFromIP2 is
                            ' tried against this connection only; the destination is searched only
                            ' if the source is still unmatched, so this fallback sets at most one
                            ' side.
                            If IsNothing(SourceIPng) And IsNothing(DestIPng) Then
                                Dim lst As New List(Of Connection)
                                lst.Add(MyConnection)
                                SourceIPng = FindIndexCore.FindUserFromIP2(SourceIP, 0, lst, False, -1, SourceIPRes, False, -1, False)
                                If IsNothing(SourceIPng) Then
                                    DestIPng = FindIndexCore.FindUserFromIP2(DestinationIP, 0, lst, False, -1, DestIPRes, False, -1, False)
                                End If
                            End If

                            If Not IsNothing(SourceIPng) Or Not IsNothing(DestIPng) Then
                                Try
                                    ' Array.Reverse swaps big-endian fields in place before
                                    ' BitConverter reads them: offset 20 holds the record's byte
                                    ' count in the NetFlow v5 layout and is passed on as Size, and
                                    ' offsets 32 and 34 are the source and destination ports.
                                    ' Address bytes at offsets 0 to 7 are not swapped.
                                    Array.Reverse(Message, i + 20, 4)
                                    RouterFlowLast = BitConverter.ToUInt32(Message, i + 20)

                                    Array.Reverse(Message, i + 32, 2)
                                    SourcePort = BitConverter.ToUInt16(Message, i + 32)

                                    Array.Reverse(Message, i + 34, 2)
                                    DestinationPort = BitConverter.ToUInt16(Message, i + 34)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                    Continue For
                                End Try


                                ' The user is the source, so the flow is outgoing: the remote end
                                ' is the destination address and port, and 128 is added to the
                                ' protocol byte at offset 38 to mark direction, so TCP 6 becomes
                                ' 134.
                                If Not IsNothing(SourceIPng) Then
                                    ISIN = False
                                    Dim tmpPD As Long = If(ISIN, Message(i + 38), Message(i + 38) + 128)
                                    ' A protocol byte of 128 or more would exceed 255 after adding
                                    ' 128; Continue For then skips the rest of this record,
                                    ' including the destination side.
                                    If tmpPD < 0 Or tmpPD > 255 Then
                                        Continue For
                                    Else
                                        ProtocolAndDirection = CByte(tmpPD)
                                    End If
                                    ' UsrIp2 weights the four destination bytes with Octet0,
                                    ' Octet1 and Octet2; the last argument carries the raw
                                    ' destination bytes in packet order.
                                    ProcessFlow(SourceIPng, ISIN, RouterFlowLast, DestinationIP, Message(i + 4) * Octet0 + Message(i + 5) * Octet1 + Message(i + 6) * Octet2 + Message(i + 7), SourcePort, DestinationPort, DestinationPort, ProtocolAndDirection, SourceIPRes, {Message(i + 4), Message(i + 5), Message(i + 6), Message(i + 7)})
                                End If

                                If Not IsNothing(DestIPng) Then
                                    ' The user is the destination, so the flow is incoming: the
                                    ' protocol byte stays as it is, so TCP stays 6, and the remote
                                    ' end is the source address and port.
                                    ISIN = True
                                    ProtocolAndDirection = CByte(If(ISIN, Message(i + 38), Message(i + 38) + 128))
                                    ProcessFlow(DestIPng, ISIN, RouterFlowLast, SourceIP, Message(i) * Octet0 + Message(i + 1) * Octet1 + Message(i + 2) * Octet2 + Message(i + 3), SourcePort, DestinationPort, SourcePort, ProtocolAndDirection, DestIPRes, {Message(i), Message(i + 1), Message(i + 2), Message(i + 3)})
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                ElseIf NetFlowVer <> 5 And NetFlowVer < 10 Then
                    ' Versions below 10 other than 5, such as 9, set FlowVerErr; 10 and above
                    ' leave it unchanged and are ignored.
                    FlowVerErr = True
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Applies one flow's byte count to a user address. DirectrionTrigger True means incoming,
        ''' counted as Rx, and False means outgoing, counted as Tx; UsrIp, UsrIp2, UsrPort and
        ''' IP_arr describe the remote end as ProcessPacket passes it. It first handles speed and
        ''' billing when the connection takes traffic from NetFlow, then checks UseNetFlow, then
        ''' writes direct SQL rows or aggregates into SubIndex.LastMinuteFlow2 depending on
        ''' FlowCollectorTime.
        ''' </summary>
        Sub ProcessFlow(ByVal Usr As User, ByVal DirectrionTrigger As Boolean, ByVal Size As UInt32, ByVal UsrIp As Integer, ByVal UsrIp2 As Long, ByVal AtPort As Integer, ByVal ToPort As Integer, ByVal UsrPort As Integer, ByVal ProtocolAndDirection As Byte, ByVal SubIndex As IP_MAC_Info, ByVal IP_arr As Byte())
            Try
                ' Reads the connection afresh from Parent, separately from the MyConnection field.
                Dim MyConnection As Connection = Parent.MyConnection
                If IsNothing(MyConnection) Then Exit Sub
                Dim Chk As Boolean = False
                ' Speed, billing and activity updates run only when the connection takes traffic
                ' and speed from NetFlow, value 2.
                If MyConnection.GetTrafficAndSpeedFrom = 2 Then 'PRIORITY NF (2)
                    Dim CurDateTimeTraf As DateTime = Now
                    If Not Usr.Autorize.DialIn Then
                        If Usr.Billing.Connected Then
                            If Usr.Billing.StatusON Then SubIndex.LastActiveTime = CurDateTimeTraf
                            Usr.Billing.LastActiveTime2 = CurDateTimeTraf
                        End If
                    End If
                    ' A first flow starts the interval at Now, so its Deviation is zero and no
                    ' speed is computed yet.
                    If SubIndex.PrevFlowTimeRx = DateTime.MinValue Then SubIndex.PrevFlowTimeRx = Now
                    If SubIndex.PrevFlowTimeTx = DateTime.MinValue Then SubIndex.PrevFlowTimeTx = Now
                    Dim Deviation As Single
                    If DirectrionTrigger = True Then
                        Deviation = (CurDateTimeTraf - SubIndex.PrevFlowTimeRx).TotalMinutes

                        ' Size is unsigned, so FlowTMP is never negative; bytes accumulate here
                        ' until the interval closes.
                        Dim FlowTMP As Long = Size
                        If FlowTMP < 0 Then FlowTMP = 0
                        SubIndex.FlowTrafficRx += FlowTMP

                        ' Chk starts False and is passed to ProcessMoney2 with the size in the Rx
                        ' slot; the LastMinuteFlow2 stage further down runs only while Chk is
                        ' False.
                        ProcessMoney2(Usr, Size, 0, UsrIp2, UsrIp, Parent, SubIndex, Chk)
                    Else
                        Deviation = (CurDateTimeTraf - SubIndex.PrevFlowTimeTx).TotalMinutes

                        Dim FlowTMP As Long = Size
                        If FlowTMP < 0 Then FlowTMP = 0
                        SubIndex.FlowTrafficTx += FlowTMP

                        ProcessMoney2(Usr, 0, Size, UsrIp2, UsrIp, Parent, SubIndex, Chk)
                    End If


                    ' An interval closes once at least 0.25 minutes, that is 15 seconds, have
                    ' passed since the previous close in this direction.
                    If Deviation >= 0.25 Then
                        If DirectrionTrigger = True Then
                            SubIndex.PrevFlowTimeRx = CurDateTimeTraf
                        Else
                            SubIndex.PrevFlowTimeTx = CurDateTimeTraf
                        End If
                        Dim TmpCurRx As Integer = 0
                        Dim TmpCurTx As Integer = 0

                        Dim SCF As Integer = 0
                        Dim SCF1 As Integer = 0
                        ' Rates divide the accumulated bytes by Deviation * 8 * Kbit_Size and are
                        ' rounded to Integer. Example with Kbit_Size 1000: 0.5 minutes gives x_in
                        ' 4000, and 6000000 Rx bytes give 1500. The opposite direction's rate is
                        ' computed from its own pending bytes, which are not reset in this call.
                        Dim x_in As Single = Deviation * (8 * MyParams.Kbit_Size)

                        TmpCurRx = SubIndex.FlowTrafficRx / x_in
                        TmpCurTx = SubIndex.FlowTrafficTx / x_in

                        If Usr.Billing.SetRx > 0 Then
                            ' A rate above 1.3 times the user's set limit is capped at that value,
                            ' so SetRx 1000 caps at 1300; a zero limit means no cap.
                            Dim Sp As Long = Usr.Billing.SetRx * 1.3
                            If TmpCurRx > Sp Then TmpCurRx = Sp
                        End If
                        If Usr.Billing.SetTx > 0 Then
                            Dim Sp As Long = Usr.Billing.SetTx * 1.3
                            If TmpCurTx > Sp Then TmpCurTx = Sp
                        End If

                        If DirectrionTrigger = True Then
                            ' Smooths a sudden drop: when the new rate is under half the previous,
                            ' a quarter of the gap is added back and the previous value shrinks by
                            ' twice that. Example: PrevRx 1000 and rate 100 give SCF 225, a
                            ' reported 325 and PrevRx 550; another 100 gives SCF 112, a reported
                            ' 212 and PrevRx 326. Otherwise the new rate simply becomes PrevRx.
                            If SubIndex.PrevRx \ 2 > TmpCurRx Then
                                SCF = (SubIndex.PrevRx - TmpCurRx) \ 4
                                TmpCurRx += SCF
                                SubIndex.PrevRx -= SCF * 2
                                If SubIndex.PrevRx < 0 Then SubIndex.PrevRx = 0
                            Else
                                SubIndex.PrevRx = TmpCurRx
                            End If
                            ' CurRx is left alone when FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES is
                            ' set, though PrevRx and the byte counter still advance.
                            If Not FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES Then SubIndex.CurRx = TmpCurRx
                            SubIndex.FlowTrafficRx = 0
                            SubIndex.PrevFlowTimeRx = CurDateTimeTraf
                        Else
                            If SubIndex.PrevTx \ 2 > TmpCurTx Then
                                SCF1 = (SubIndex.PrevTx - TmpCurTx) \ 4
                                TmpCurTx += SCF1
                                SubIndex.PrevTx -= SCF1 * 2
                                If SubIndex.PrevTx < 0 Then SubIndex.PrevTx = 0
                            Else
                                SubIndex.PrevTx = TmpCurTx
                            End If
                            If Not FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES Then SubIndex.CurTx = TmpCurTx
                            SubIndex.FlowTrafficTx = 0
                            SubIndex.PrevFlowTimeTx = CurDateTimeTraf
                        End If

                        ' Above ActivityThreshold2 in either direction, Change actions are queued
                        ' for each IP_MAC with a non-empty on or off address-list ID on this
                        ' connection. SecondStopAction is set before queuing, so this runs once
                        ' while the flag stays True.
                        If TmpCurRx > ActivityThreshold2 Or TmpCurTx > ActivityThreshold2 Then
                            If Not Usr.Billing.SecondStopAction Then
                                Usr.Billing.SecondStopAction = True
                                For IPMACindex As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim IPMAC As IP_MAC_Info = Usr.Autorize.IP_MAC(IPMACindex)
                                    Dim tmpStr As String = IPMAC.GetOnUsersAdrListID(MyConnection.GUID)
                                    If tmpStr.Length > 0 Then
                                        Dim ActAdd = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(ActAdd, Parent)
                                    End If
                                    tmpStr = IPMAC.GetOffUsersAdrListID(MyConnection.GUID)
                                    If tmpStr.Length > 0 Then
                                        Dim ActAdd = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(ActAdd, Parent)
                                    End If
                                Next
                            End If
                        End If

                        If Not Usr.Autorize.DialIn Then
                            ' This test uses >= while the block above uses >, so a rate exactly
                            ' equal to ActivityThreshold2 marks activity without queuing
                            ' address-list actions.
                            If TmpCurTx >= ActivityThreshold2 Or TmpCurRx >= ActivityThreshold2 Then
                                If Usr.Billing.LinkedToTik3(MyConnection, False) Then
                                    Usr.ActiveState.AddLastActivityTik(MyConnection.GUID)
                                    Usr.Billing.Connected = True
                                    Usr.Billing.LastActiveTime2 = CurDateTimeTraf
                                End If
                            End If
                        End If
                    End If
                End If

                ' The flow-recording stages below run whether or not the speed stage ran, but only
                ' when NetFlow is enabled on the connection.
                If Not MyConnection.UseNetFlow Then Exit Sub

                If MyConnection.OnlyStaticPortNetFlow Then
                    ' With OnlyStaticPortNetFlow, flows where both ports are above 1024 are
                    ' dropped; 50000 to 443 is kept, 50000 to 60000 is dropped.
                    If AtPort > 1024 And ToPort > 1024 Then
                        Exit Sub
                    End If
                End If
                ' FlowCollectorTime 0 means one SQL row per flow record; any other value
                ' aggregates into LastMinuteFlow2 instead.
                If MyParams.FlowCollectorTime = 0 Then
                    ' Shifts the port by 32768, mapping 0..65535 onto -32768..32767; port 443
                    ' becomes -32325.
                    Dim UsrPortSub As Integer = UsrPort - 32768
                    Dim Host As String = ""
                    Dim HostRes As HostItem
                    ' Host names come from ResolveCache under its lock; on a miss the reverse
                    ' lookup runs within this call with the octets joined in reverse order, and
                    ' the result is inserted into the cache marked finished.
                    If MyParams.AutoResolveHostsInFlow Then
                        HostRes = Nothing
                        SyncLock ResolveCache
                            HostRes = FindInResolveCache(ResolveCache, UsrIp, CInt(ResolveCache.Count / 2), CInt(ResolveCache.Count / 2), ResolveCache.Count - 1, 0, 0)
                        End SyncLock
                        If Not IsNothing(HostRes) Then
                            Host = HostRes.Host
                        Else
                            Dim TNHst As New HostItem(UsrIp, {IP_arr(0), IP_arr(1), IP_arr(2), IP_arr(3)}, Nothing)
                            Dim WCL As New MyWebClient
                            Host = ReverseIPLookup2(IP_arr(3) & "." & IP_arr(2) & "." & IP_arr(1) & "." & IP_arr(0), WCL)
                            WCL.Dispose()
                            WCL = Nothing
                            TNHst.Host = Host
                            TNHst.Finished = True
                            TNHst.InsertInCache(False)
                        End If
                    End If


                    If Size > UInt32.MaxValue Then
                        Size = 4294967295
                    End If

                    SyncLock Flow_Stack
                        ' Each row holds the user's ShortGUID2, the Unix time, the remote IP, the
                        ' shifted port, the protocol with direction, the byte count, the address's
                        ' Acc_index, and the host quoted after EscapeString, or NULL when empty;
                        ' the table name comes from MyParams.CurTable.
                        Flow_Stack.Add(String.Format("INSERT INTO `" + MyParams.CurTable + "` VALUES ({0},{1},{2},{3},{4},{5},{6},{7});", Usr.Autorize.ShortGUID2, DateToUNIXtime(Now), UsrIp, UsrPortSub, ProtocolAndDirection, Size, SubIndex.Acc_index, If(String.IsNullOrEmpty(Host), "NULL", "'" & EscapeString(Host) & "'")))
                        Dim StackCount As Integer = Flow_Stack.Count
                        Dim WriteStack As Boolean = False
                        ' After more than 10 seconds since the last hand-off, all queued rows move
                        ' to the writer's Flow_Stack. The 111 ms sleep happens while Flow_Stack is
                        ' locked, holding up other threads adding rows. Locks nest Flow_Stack
                        ' first, then the writer's list, and copy plus RemoveRange happen under
                        ' both, so no row is lost or sent twice.
                        If (Now - LastWriteFastFlow).TotalSeconds > 10 Then
                            Threading.Thread.Sleep(111)
                            WriteStack = True
                        ElseIf (Now - LastWriteFastFlow).TotalSeconds > 10.2 Then
                            WriteStack = True
                        End If
                        If WriteStack Then
                            LastWriteFastFlow = Now
                            If StackCount > 0 Then
                                Dim StackItems(StackCount - 1) As String
                                Flow_Stack.CopyTo(0, StackItems, 0, StackCount)
                                SyncLock BG_Worker.FlowWriterObj.Flow_Stack
                                    BG_Worker.FlowWriterObj.Flow_Stack.AddRange(StackItems)
                                    Flow_Stack.RemoveRange(0, StackCount)
                                End SyncLock
                            End If
                        End If
                    End SyncLock
                Else
                    ' Aggregation runs only while Chk is False after the speed stage.
                    If Not Chk Then
                        Dim UsrPortSub As Integer = UsrPort - 32768
                        Try
                            ' The key joins the decimal texts of IP, unshifted port and protocol
                            ' byte and converts the digits to Long; IP 167772161, port 443 and
                            ' protocol 6 give 1677721614436. Different triples can give the same
                            ' digits, such as port 1 with protocol 34 and port 13 with protocol 4,
                            ' so a hit is verified field by field below.
                            Dim SUBL_UNIQ As Long = (UsrIp.ToString & UsrPort.ToString & ProtocolAndDirection.ToString)
                            Dim LastCenter As Integer = -1

                            ' LastCenter comes back as the insertion position used when no entry
                            ' matches.
                            Dim Flow2 As LastMinuteFlowInfo2 = FastFindLastMinuteFlow_Core(SUBL_UNIQ, SubIndex.LastMinuteFlow2, 0, SubIndex.LastMinuteFlow2.Count - 1, LastCenter)
                            If Not IsNothing(Flow2) Then
                                ' A match on stored IP, shifted port and protocol adds Size to the
                                ' incoming or outgoing total and refreshes ActionTime.
                                If Flow2.IP = UsrIp AndAlso Flow2.Port = UsrPortSub AndAlso Flow2.ProtocolAndDirection = ProtocolAndDirection Then
                                    If DirectrionTrigger = True Then
                                        Flow2.TrafSizeIN += Size
                                    Else
                                        Flow2.TrafSizeOUT += Size
                                    End If
                                    Flow2.ActionTime = Now
                                Else
                                    ' On a key hit with different fields, the whole list is
                                    ' scanned from the end for a true match; failing that, a new
                                    ' entry goes in right after the hit, at LastCenter, keeping
                                    ' key order.
                                    WriteToLog("[dbg] Fast flow search error!", False)
                                    For LMFi As Integer = SubIndex.LastMinuteFlow2.Count - 1 To 0 Step -1
                                        Dim LMF As LastMinuteFlowInfo2 = SubIndex.LastMinuteFlow2(LMFi)
                                        If Not IsNothing(LMF) Then
                                            If LMF.IP = UsrIp AndAlso LMF.Port = UsrPortSub AndAlso LMF.ProtocolAndDirection = ProtocolAndDirection Then
                                                If DirectrionTrigger = True Then
                                                    LMF.TrafSizeIN += Size
                                                Else
                                                    LMF.TrafSizeOUT += Size
                                                End If
                                                LMF.ActionTime = Now
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    Dim NData_In As Long
                                    Dim NData_Out As Long
                                    If DirectrionTrigger = True Then NData_In = Size Else NData_Out = Size
                                    ' New entries carry Size in this direction's total, start with
                                    ' ActionTime Now, and get their host from AddToResolve.
                                    Dim NFlow As New LastMinuteFlowInfo2(UsrIp, NData_In, NData_Out, UsrPortSub, ProtocolAndDirection, Now, Nothing)
                                    NFlow.Host = AddToResolve(UsrIp, IP_arr, NFlow)
                                    If Not IsNothing(NFlow) Then
                                        SyncLock SubIndex.LastMinuteFlow2
                                            ' Clamps the position to 0..Count, the range
                                            ' List.Insert accepts, while holding the list lock.
                                            If LastCenter < 0 Then LastCenter = 0 Else If LastCenter > SubIndex.LastMinuteFlow2.Count Then LastCenter = SubIndex.LastMinuteFlow2.Count
                                            SubIndex.LastMinuteFlow2.Insert(LastCenter, NFlow)
                                        End SyncLock
                                    End If
                                End If
                            Else
                                Dim NData_In As Long
                                Dim NData_Out As Long
                                If DirectrionTrigger = True Then NData_In = Size Else NData_Out = Size
                                Dim NFlow As New LastMinuteFlowInfo2(UsrIp, NData_In, NData_Out, UsrPortSub, ProtocolAndDirection, Now, Nothing)
                                NFlow.Host = AddToResolve(UsrIp, IP_arr, NFlow)
                                If Not IsNothing(NFlow) Then
                                    SyncLock SubIndex.LastMinuteFlow2
                                        If LastCenter < 0 Then LastCenter = 0 Else If LastCenter > SubIndex.LastMinuteFlow2.Count Then LastCenter = SubIndex.LastMinuteFlow2.Count
                                        SubIndex.LastMinuteFlow2.Insert(LastCenter, NFlow)
                                    End SyncLock
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try

                        ' When the list exceeds MaxFlows, the first MaxFlows / 10 entries, those
                        ' with the lowest keys, are removed, so 20480 removes 2048; DropedSQL is
                        ' set True, which logs a warning.
                        If SubIndex.LastMinuteFlow2.Count > MaxFlows Then
                            SyncLock SubIndex.LastMinuteFlow2
                                DropedSQL = True
                                SubIndex.LastMinuteFlow2.RemoveRange(0, CInt(MaxFlows / 10))
                            End SyncLock
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Binary search of a LastMinuteFlow2 list sorted by FlowUNIQ over StartPos..EndPos. A hit
        ''' returns the entry and sets LastCenter to the index after it; a miss returns Nothing with
        ''' LastCenter as an insertion position. LastCenter is ByRef and passed into each recursive
        ''' call, so the innermost frame's value reaches the caller. Nothing entries met at the
        ''' center or just after it are removed from the list during the search.
        ''' </summary>
        Private Function FastFindLastMinuteFlow_Core(ByVal DstFlowUNIQ As Long, ByVal LastMinuteFlow2 As List(Of LastMinuteFlowInfo2), ByVal StartPos As Integer, ByVal EndPos As Integer, Optional ByRef LastCenter As Integer = -1) As LastMinuteFlowInfo2
            Dim CurCenter As Integer = -1
            Try
                Dim Dst As Integer = EndPos - StartPos

                If Dst > 1 Then
                    CurCenter = Math.Floor((EndPos + StartPos) / 2)
                    Dim SelFlow As LastMinuteFlowInfo2
                    Dim SelNextFlow As LastMinuteFlowInfo2
                    ' The loop retries after each removal of a Nothing entry; the Count check
                    ' repeats on every pass because removals shrink the list, and a center past
                    ' the end returns Nothing.
                    Do
                        SelFlow = Nothing
                        SelNextFlow = Nothing
                        SyncLock LastMinuteFlow2
                            If CurCenter >= LastMinuteFlow2.Count Then Return Nothing
                            SelFlow = LastMinuteFlow2(CurCenter)
                            If IsNothing(SelFlow) Then
                                LastMinuteFlow2.RemoveAt(CurCenter)
                                Continue Do
                            End If
                            If CurCenter < LastMinuteFlow2.Count - 1 Then
                                SelNextFlow = LastMinuteFlow2(CurCenter + 1)
                            Else
                                SelNextFlow = SelFlow
                            End If
                            If IsNothing(SelNextFlow) Then
                                LastMinuteFlow2.RemoveAt(CurCenter + 1)
                                Continue Do
                            End If
                            Exit Do
                        End SyncLock
                    Loop
                    ' At the list's end SelNextFlow is the center itself, so the Count test keeps
                    ' it from being matched a second time.
                    If SelFlow.FlowUNIQ = DstFlowUNIQ Then
                        LastCenter = CurCenter + 1
                        Return SelFlow
                    ElseIf LastMinuteFlow2.Count > CurCenter + 1 AndAlso SelNextFlow.FlowUNIQ = DstFlowUNIQ Then
                        LastCenter = CurCenter + 2
                        Return SelNextFlow
                    Else
                        ' Recursion keeps the center as a bound; with Dst at least 2 the range
                        ' shrinks on every step until the scan branch is reached.
                        If SelFlow.FlowUNIQ < DstFlowUNIQ Then
                            Return FastFindLastMinuteFlow_Core(DstFlowUNIQ, LastMinuteFlow2, CurCenter, EndPos, LastCenter)
                        Else
                            Return FastFindLastMinuteFlow_Core(DstFlowUNIQ, LastMinuteFlow2, StartPos, CurCenter, LastCenter)
                        End If
                    End If
                Else
                    ' Ranges of two entries or fewer are scanned under the lock, skipping indexes
                    ' past the end and Nothing entries.
                    SyncLock LastMinuteFlow2
                        For i As Integer = StartPos To EndPos
                            If i < LastMinuteFlow2.Count Then
                                Dim MinF As LastMinuteFlowInfo2 = LastMinuteFlow2(i)
                                If Not IsNothing(MinF) Then
                                    If LastMinuteFlow2.Count > i Then
                                        If MinF.FlowUNIQ = DstFlowUNIQ Then
                                            LastCenter = i + 1
                                            Return MinF
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End SyncLock
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' This runs only when the narrow-range branch missed. It picks the insertion point: 0
            ' before the first key, Count after the last key, otherwise the middle of the range
            ' plus one. An empty list gives 0 and a single entry 0 or 1 by its key.
            If CurCenter < 0 Then
                Dim SUBL_UNIQ_MIN As Long = 0
                Dim SUBL_UNIQ_MAX As Long = 99999999999999999
                SyncLock LastMinuteFlow2
                    Dim CNT As Integer = LastMinuteFlow2.Count
                    If CNT > 0 Then
                        If CNT > 1 Then
                            Dim F As LastMinuteFlowInfo2 = LastMinuteFlow2(0)
                            Dim L As LastMinuteFlowInfo2 = LastMinuteFlow2(CNT - 1)
                            If Not IsNothing(F) And Not IsNothing(L) Then
                                SUBL_UNIQ_MIN = F.FlowUNIQ
                                SUBL_UNIQ_MAX = L.FlowUNIQ

                                ' Example: StartPos 4, EndPos 5 and a key between the first and
                                ' last entries give CurCenter 4, then 4 + 1 = 5.
                                CurCenter = Math.Floor((EndPos + StartPos) / 2)

                                If DstFlowUNIQ < SUBL_UNIQ_MIN Then
                                    CurCenter = 0
                                ElseIf DstFlowUNIQ > SUBL_UNIQ_MAX Then
                                    CurCenter = LastMinuteFlow2.Count
                                Else
                                    CurCenter = CurCenter + 1
                                End If
                            End If
                        Else
                            CurCenter = If(Not IsNothing(LastMinuteFlow2(0)) AndAlso DstFlowUNIQ < LastMinuteFlow2(0).FlowUNIQ, 0, 1)
                        End If
                    Else
                        CurCenter = 0
                    End If
                End SyncLock
            End If
            LastCenter = CurCenter
            Return Nothing
        End Function

        Dim QCounter As Integer = 0
        Dim _DropedSQL As Boolean = False
        ''' <summary>
        ''' Logs the slow-database warning only when the value changes, so repeated trims while it
        ''' stays True log once.
        ''' </summary>
        Private Property DropedSQL As Boolean
            Get
                Return _DropedSQL
            End Get
            Set(value As Boolean)
                If value <> _DropedSQL Then
                    WriteToLog("Slow NetFlow DB performance! Droped some records!", False)
                    _DropedSQL = value
                End If
            End Set
        End Property

        Friend SQLobj As SQL

        ''' <summary>
        ''' Set True by ProcessPacket for versions below 10 other than 5, and False whenever a
        ''' version 5 packet arrives.
        ''' </summary>
        Public FlowVerErr As Boolean
        Public CloseDBConnection As Boolean

        Public LastConnectionError As DateTime = Now

        Public Sub New()
        End Sub
    End Class
End Namespace
