' Parses NetFlow version 5 datagrams passed to ProcessPacket and matches the two addresses of each
' 48-byte record against UsersIPs, a list of subscriber addresses sorted by FillIPRange. Each
' matched side goes to ProcessFlow with the peer address, the ports, the byte count and a protocol
' byte. FillIPRange rebuilds UsersIPs under a lock that FastFindUSRindexFromIP also reads under;
' any address not found there falls through to FindIndexCore.FindUserFromIP2. ProcessFlow updates
' per-address counters and speeds, charges traffic through Core_Base.ProcessMoney2, and then
' either queues one SQL INSERT per flow for the background writer or merges the flow into a
' per-address list kept sorted by FastFindLastMinuteFlow_Core.
Imports System.Net.Sockets
Imports System.Threading


Namespace ZentaLia
''' <summary>
''' Прилад прийому заголовків Netflow
''' </summary>
Class FlowMonitor
    ''' <summary>
    ''' Supplies MyConnection to FillIPRange and ProcessFlow, and is passed on to ProcessMoney2 and
    ''' AddToActionStack.
    ''' </summary>
    Friend Property Parent As MikroTikObjects
    Friend Property Reconnect As Boolean = False
    ''' <summary>
    ''' These are 256³, 256² and 256. They fold four address bytes into one Long for ProcessFlow. For
    ''' example, 10, 0, 0, 1 gives 10 × 16777216 + 1 = 167772161.
    ''' </summary>
    Private Octet0 As Long = 16777216
    Private Octet1 As Long = 65536
    Private Octet2 As Long = 256
    Private LastReCreateConnectionToDB As Date = Date.MinValue
    Friend LastPacketReseaved As Date = Date.MinValue
    Public udpClient As UdpClient
    ''' <summary>
    ''' Year 1 plus 1969 years gives 1 January 1970.
    ''' </summary>
    Private EtalonDate As Date = Date.MinValue.AddYears(1969)
    Private PrevTable As String = ""
    Friend LastRefUsrIPRanges As Date = Date.MinValue
    Friend MyIPRange As New List(Of MyIPRangeInfo)
    ''' <summary>
    ''' Holds an inclusive pair of integer addresses, IP1 to IP2.
    ''' </summary>
    Friend Class MyIPRangeInfo
        Friend IP1 As Long
        Friend IP2 As Long
        Sub New(ByVal IP1_ As Long, ByVal IP2_ As Long)
            IP1 = IP1_
            IP2 = IP2_
        End Sub
    End Class
    Private MaxFlows As Integer = 20480 'Ліміт 20480 потоків на юзера
    Private UsersIPs As New List(Of Settings.IP_DATA)
    Private MyConnection As Settings.Connection = Nothing
    ''' <summary>
    ''' Set to construction time, so the first handoff of queued SQL rows in ProcessFlow waits until
    ''' more than 10 seconds have passed.
    ''' </summary>
    Friend LastWriteFastFlow As Date = Now
    Friend SQLobj As SQL

    Private QCounter As Integer = 0

    ''' <summary>
    ''' Holds INSERT statements built by ProcessFlow until they are moved in one batch to
    ''' BG_Worker.FlowWriterObj.Flow_Stack; callers lock on the list itself.
    ''' </summary>
    Friend Flow_Stack As New List(Of String)

    Friend LastDay As Integer = -1

    ''' <summary>
    ''' Set True by ProcessPacket when a packet reports a version below 10 other than 5, and cleared
    ''' by each version 5 packet.
    ''' </summary>
    Public FlowVerErr As Boolean

    Public CloseDBConnection As Boolean

    Public LastConnectionError As DateTime = Now

    ''' <summary>
    ''' Rebuilds UsersIPs from the users linked to the parent connection, then sorts it by IP_INT so
    ''' that FastFindUSRindexFromIP can bisect it. The list is built in a local first and swapped in
    ''' under the UsersIPs lock, so a reader sees either the old or the new content, never a
    ''' half-built list. An error on one user is logged and that user is skipped.
    ''' </summary>
    Public Sub FillIPRange()
        Try
            Dim UsrIPs As New List(Of Settings.IP_DATA)
            ' Cached in the field because ProcessPacket uses it later for its fallback user
            ' lookup.
            MyConnection = Parent.MyConnection
            If IsNothing(MyConnection) Then Exit Sub

            ' A refresh time that lies in the future, for example after the clock was set back, is
            ' pulled back to now.
            If (LastRefUsrIPRanges - Now).TotalSeconds > 0 Then LastRefUsrIPRanges = Now
            'Максимальна кількість потоків у буфері
            MaxFlows = 20480 * MyParams.FlowCollectorTime * If(MyParams.AutoResolveHostsInFlow, 10, 1)
            Dim TMPUsrColl As New List(Of User)
            ' Iterates over a copy, so changes made to UsersArray during the loop do not disturb
            ' the index walk.
            TMPUsrColl.AddRange(UsersArray)
            For i = TMPUsrColl.Count - 1 To 0 Step -1
                Try
                    Dim Usr As User = TMPUsrColl(i)
                    If Usr.Billing.LinkedToTik3(MyConnection, False) Then
                        For ixx = 0 To Usr.Autorize.IP_MAC.Count - 1
                            ' Entries whose IP string has six characters or fewer are skipped.
                            If Usr.Autorize.IP_MAC(ixx).IP.Length > 6 Then
                                ' One address per entry is normally taken: IP_INT when the IP is
                                ' valid, otherwise the PPP address of a connected dial-in user. An
                                ' entry with additional IPs instead contributes every value from
                                ' AdditionalIPs3, and each of those values points back to the same
                                ' IP_MAC object.
                                If Usr.Autorize.IP_MAC(ixx).AdditionalIPs.Count = 0 Then
                                    If Usr.Autorize.IP_MAC(ixx).IsCorrectIP Then
                                        UsrIPs.Add(New Settings.IP_DATA(Usr.Autorize.IP_MAC(ixx).IP_INT, Usr.Autorize.IP_MAC(ixx)))
                                    Else
                                        If Usr.Autorize.DialIn AndAlso Usr.Autorize.IP_MAC(ixx).Connected AndAlso Usr.Autorize.IP_MAC(ixx).PPP_IP_INT <> 0 Then
                                            UsrIPs.Add(New Settings.IP_DATA(Usr.Autorize.IP_MAC(ixx).PPP_IP_INT, Usr.Autorize.IP_MAC(ixx)))
                                        End If
                                    End If
                                Else
                                    For ix = Usr.Autorize.IP_MAC(ixx).AdditionalIPs3.Count - 1 To 0 Step -1
                                        UsrIPs.Add(New Settings.IP_DATA(Usr.Autorize.IP_MAC(ixx).AdditionalIPs3(ix), Usr.Autorize.IP_MAC(ixx)))
                                    Next
                                End If
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
            TMPUsrColl.Clear()
            TMPUsrColl = Nothing

            Try
                ' Sorts an index array instead of the IP_DATA objects themselves. Each SortArr
                ' keeps its original position in id, so after sorting, UsersIPs is refilled from
                ' UsrIPs in ascending address order. An empty UsrIPs gives a zero-length array and
                ' an empty UsersIPs.
                Dim SortedArr(UsrIPs.Count - 1) As Core_Base.SortArr
                For I As Integer = 0 To UsrIPs.Count - 1
                    SortedArr(I) = New Core_Base.SortArr
                    SortedArr(I).id = I
                    SortedArr(I).val_int3 = UsrIPs(I).IP_INT
                Next
                Array.Sort(Of Core_Base.SortArr)(SortedArr, Function(a, b) Decimal.Compare(a.val_int3, b.val_int3))
                SyncLock UsersIPs
                    UsersIPs.Clear()
                    For I As Integer = 0 To SortedArr.Length - 1
                        UsersIPs.Add(UsrIPs(SortedArr(I).id))
                    Next
                End SyncLock
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Recursive bisection over UsersIPs between StartPos and EndPos inclusive. It returns the
    ''' IP_MAC_Info owner of the matching address, or Nothing. Callers must hold the UsersIPs lock.
    ''' The midpoint E stays in both halves, so the range narrows until EndPos − StartPos ≤ 1, and
    ''' then a bounded linear scan finishes the search. Example: 5 entries, range 0–4, gives E = 2;
    ''' E and E + 1 are tested, and the search then goes on in 2–4 or in 0–2.
    ''' </summary>
    Private Function FastFindUSRindexFromIP(ByVal IP_INT As Integer, ByVal StartPos As Integer, ByVal EndPos As Integer) As Settings.IP_MAC_Info
        Dim E As Integer = -1
        Try
            Dim I As Integer = EndPos - StartPos
            If I > 1 Then
                E = Math.Floor((EndPos + StartPos) / 2)
                If UsersIPs(E).IP_INT = IP_INT Then Return UsersIPs(E).IPobj
                ' Tests the neighbour too, because the range never drops E itself and would
                ' otherwise need an extra level to reach E + 1.
                If UsersIPs.Count > E + 1 AndAlso UsersIPs(E + 1).IP_INT = IP_INT Then Return UsersIPs(E + 1).IPobj
                If UsersIPs(E).IP_INT < IP_INT Then
                    Return FastFindUSRindexFromIP(IP_INT, E, EndPos)
                Else
                    Return FastFindUSRindexFromIP(IP_INT, StartPos, E)
                End If
            Else
                ' With an empty list the call arrives with EndPos = −1, so this loop does not run
                ' and Nothing is returned.
                For K As Integer = StartPos To EndPos
                    If K >= 0 AndAlso K < UsersIPs.Count AndAlso UsersIPs(K).IP_INT = IP_INT Then Return UsersIPs(K).IPobj
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Walks one NetFlow datagram. The 24-byte header is followed by 48-byte records, and each
    ''' record is looked up by its first address (bytes 0–3) and second address (bytes 4–7). A
    ''' record can be credited to two users, one on each side. Errors within a record are logged,
    ''' and the loop moves on to the next record.
    ''' </summary>
    Friend Sub ProcessPacket(ByVal Message() As Byte)
        Try
            Dim VerOctet1 As Long = 0, VerOctet2 As Long = 0, CountOctet1 As Long = 0, CountOctet2 As Long = 0, Version As Long = 0, Count As Long = 0
            Try
                ' A datagram shorter than one header plus one record holds no complete flow.
                If Message.Length < 48 Then Exit Sub
            Catch
                Exit Sub
            End Try
            Try
                VerOctet1 = Message(0)
                VerOctet2 = Message(1)
                CountOctet1 = Message(2)
                CountOctet1 = Message(3)

                ' The two version bytes are combined as high × 10 + low; bytes 0 and 5 give 5. Any
                ' version below 10 other than 5 sets FlowVerErr.
                Version = VerOctet1 * 10 + VerOctet2
                Count = CountOctet1 * 10 + CountOctet2
            Catch ex As Exception
                ErrorToLog(ex, "VerOctet1 = " & CStr(Message(0)) & ", VerOctet2 = " & CStr(Message(1)) & ", CountOctet1 = " & CStr(Message(2)) & ", CountOctet2 = " & CStr(Message(3)), False, False, False)
                Exit Sub
            End Try
            If Version = 5 Then
                LastFlowRecieved = Now
                LastPacketReseaved = Now
                'The rest of the octets of the header are some kind of counters 
                'the details of which are not essential to this topic. 
                'Each data packet consists of header + data flows.
                'But only octets 2,3 are supporting variable. Octets 0 and 1 are constant for NetFlow 5. 
                FlowVerErr = False
                ' Records start at offset 24 and repeat every 48 bytes; a trailing partial record
                ' ends processing of the packet.
                For I As Integer = 24 To Message.Length - 1 Step 48
                    Try
                        If Message.Length < I + 48 Then Exit Sub '48 - bytes for each flow info
                        Dim DstIP As Integer
                        Dim NextHop As Integer
                        Try
                            ' Both addresses are read with BitConverter in machine byte order. The
                            ' resulting integers must use the same encoding as IP_INT in UsersIPs
                            ' for the bisection to match.
                            DstIP = BitConverter.ToInt32(New Byte() {Message(I), Message(I + 1), Message(I + 2), Message(I + 3)}, 0)
                            NextHop = BitConverter.ToInt32(New Byte() {Message(I + 4), Message(I + 5), Message(I + 6), Message(I + 7)}, 0)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                            Continue For
                        End Try
                        Dim USR As User = Nothing
                        Dim USR2 As User = Nothing
                        Dim SubIndex As Settings.IP_MAC_Info = Nothing
                        Dim SubIndex2 As Settings.IP_MAC_Info = Nothing
                        ' Both lookups share one lock so that FillIPRange cannot swap the list
                        ' between them.
                        SyncLock UsersIPs
                            SubIndex = FastFindUSRindexFromIP(DstIP, 0, UsersIPs.Count - 1)
                            If Not IsNothing(SubIndex) Then USR = SubIndex.Parent
                            SubIndex2 = FastFindUSRindexFromIP(NextHop, 0, UsersIPs.Count - 1)
                            If Not IsNothing(SubIndex2) Then USR2 = SubIndex2.Parent
                        End SyncLock
                        ' Runs the slower lookup only when neither address matched the sorted
                        ' list. The second address is tried only if the first found nobody, so
                        ' this path yields at most one user.
                        If IsNothing(USR) And IsNothing(USR2) Then
                            Dim TmpConCol As New List(Of Settings.Connection)
                            TmpConCol.Add(MyConnection)
                            USR = FindIndexCore.FindUserFromIP2(DstIP, 0, TmpConCol, False, -1, SubIndex, False)
                            If IsNothing(USR) Then
                                USR2 = FindIndexCore.FindUserFromIP2(NextHop, 0, TmpConCol, False, -1, SubIndex2, False)
                            End If
                        End If
                        If Not IsNothing(USR) Or Not IsNothing(USR2) Then
                            Dim SizeO1 As UInt32
                            Dim AtPort As Integer
                            Dim ToPort As Integer
                            Try
                                ' NetFlow fields are big-endian. Each field is reversed in place
                                ' before BitConverter reads it, which gives the right value on a
                                ' little-endian machine. This changes the Message buffer, so each
                                ' field of a record must be reversed only once.
                                Array.Reverse(Message, I + 20, 4)
                                ' Offset 20 holds the 32-bit byte count; offsets 32 and 34 hold
                                ' the two 16-bit ports.
                                SizeO1 = BitConverter.ToUInt32(Message, I + 20)
                                Array.Reverse(Message, I + 32, 2)
                                AtPort = BitConverter.ToUInt16(Message, I + 32)
                                Array.Reverse(Message, I + 34, 2)
                                ToPort = BitConverter.ToUInt16(Message, I + 34)
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                                Continue For
                            End Try

                            Dim Direction As Boolean
                            Dim ProtocolAndDirection As Byte
                            If Not IsNothing(USR) Then
                                Direction = False
                                'UsrPort
                                Dim UP0 As Long = If(Direction, Message(I + 38), Message(I + 38) + 128)
                                If UP0 < 0 Or UP0 > 255 Then
                                    Continue For
                                End If
                                Dim UsrPort As Byte = UP0

                                ' The user matched on the first address gets the second address as
                                ' its peer. The peer is passed both as the raw integer and as a
                                ' big-endian Long built with the Octet multipliers, along with the
                                ' second port and the unchanged bytes 4–7.
                                ProcessFlow(USR, Direction, SizeO1, NextHop, Message(I + 4) * Octet0 + Message(I + 5) * _
                                         Octet1 + Message(I + 6) * Octet2 + Message(I + 7), AtPort, ToPort, ToPort, UsrPort, SubIndex, New Byte() {Message(I + 4), Message(I + 5), Message(I + 6), Message(I + 7)})
                            End If
                            If Not IsNothing(USR2) Then
                                Direction = True
                                ' Direction is True here, so the protocol byte is passed without
                                ' the 128 mark, and the user matched on the second address gets
                                ' the first address and first port as its peer.
                                ProtocolAndDirection = If(Direction, Message(I + 38), Message(I + 38) + 128)
                                ProcessFlow(USR2, Direction, SizeO1, DstIP, Message(I) * Octet0 + Message(I + 1) * _
                                         Octet1 + Message(I + 2) * Octet2 + Message(I + 3), AtPort, ToPort, AtPort, ProtocolAndDirection, SubIndex2, New Byte() {Message(I), Message(I + 1), Message(I + 2), Message(I + 3)})
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            Else
                If Version <> 5 And Version < 10 Then FlowVerErr = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Handles one side of one flow for Usr. When the connection takes traffic from flows
    ''' (GetTrafficAndSpeedFrom = 2), it accumulates bytes on SubIndex, charges them through
    ''' ProcessMoney2 and, at most every 15 seconds per direction, turns the total into a smoothed
    ''' speed. If the connection uses NetFlow, the flow is then logged in one of two ways: with
    ''' FlowCollectorTime = 0 it becomes an SQL row; otherwise it is merged into
    ''' SubIndex.LastMinuteFlow2. DirectrionTrigger True counts as Rx/IN and False as Tx/OUT.
    ''' </summary>
    Public Sub ProcessFlow(ByVal Usr As User, ByVal DirectrionTrigger As Boolean, ByVal Size As UInteger, ByVal UsrIp As Integer, ByVal UsrIp2 As Long, ByVal AtPort As Integer, ByVal ToPort As Integer, ByVal UsrPort As Integer, ByVal ProtocolAndDirection As Byte, ByVal SubIndex As Settings.IP_MAC_Info, ByVal IP_arr() As Byte)
        Try
            Dim MyConnection As Settings.Connection = Parent.MyConnection
            If IsNothing(MyConnection) Then Exit Sub

            Dim ActivityTriggered As Boolean = False
            If MyConnection.GetTrafficAndSpeedFrom = 2 Then
                Dim CurrentTime As Date = Now
                If Not Usr.Autorize.DialIn Then
                    If Usr.Billing.Connected Then
                        If Usr.Billing.StatusON Then SubIndex.LastActiveTime = CurrentTime
                        Usr.Billing.LastActiveTime2 = CurrentTime
                    End If
                End If
                ' A Date compared with Nothing tests for Date.MinValue, so the first flow for an
                ' address starts its timers now and measures 0 minutes.
                If SubIndex.PrevFlowTimeRx = Nothing Then
                    SubIndex.PrevFlowTimeRx = Now
                End If
                If SubIndex.PrevFlowTimeTx = Nothing Then
                    SubIndex.PrevFlowTimeTx = Now
                End If
                Dim Minutes As Single = If(DirectrionTrigger, (CurrentTime - SubIndex.PrevFlowTimeRx).TotalMinutes, (CurrentTime - SubIndex.PrevFlowTimeTx).TotalMinutes)
                Dim S As Integer = Size
                If S < 0 Then S = 0
                If DirectrionTrigger Then
                    SubIndex.FlowTrafficRx += S
                    ' Rx and Tx are passed to ProcessMoney2 in separate argument positions, and
                    ' the other position gets 0. ActivityTriggered is handed in here and later
                    ' decides whether the flow is merged into LastMinuteFlow2.
                    Core_Base.ProcessMoney2(Usr, Size, 0, UsrIp2, UsrIp, Me.Parent, SubIndex, ActivityTriggered)
                Else
                    SubIndex.FlowTrafficTx += S
                    Core_Base.ProcessMoney2(Usr, 0, Size, UsrIp2, UsrIp, Me.Parent, SubIndex, ActivityTriggered)
                End If
                If Minutes >= 0.25 Then '15 seconds
                    If DirectrionTrigger Then SubIndex.PrevFlowTimeRx = CurrentTime Else SubIndex.PrevFlowTimeTx = CurrentTime
                    Dim CalcZSX1 As Integer = 0, CalcZSX2 As Integer = 0, CalcZSX3 As Integer = 0, CalcZSX4 As Integer = 0
                    ' Example: 15 seconds is 0.25 minutes; with Kbit_Size 1024 the divider is 0.25
                    ' × 8 × 1024 = 2048, so 1000000 accumulated bytes give a speed of 488.
                    Dim speeddivider As Single = Minutes * (8 * MyParams.Kbit_Size)

                    CalcZSX1 = SubIndex.FlowTrafficRx / speeddivider
                    CalcZSX2 = SubIndex.FlowTrafficTx / speeddivider

                    If Usr.Billing.SetRx > 0 Then
                        ' A speed with a configured limit is capped at 1.3 times that limit; a
                        ' limit of 1000 caps it at 1300.
                        Dim LimitRx As Long = CLng(Usr.Billing.SetRx * 1.3)
                        If CalcZSX1 > LimitRx Then CalcZSX1 = LimitRx
                    End If
                    If Usr.Billing.SetTx > 0 Then
                        Dim LimitTx As Long = CLng(Usr.Billing.SetTx * 1.3)
                        If CalcZSX2 > LimitTx Then CalcZSX2 = LimitTx
                    End If
                    If DirectrionTrigger Then
                        ' Peak smoothing. When the new speed is at least half the previous peak,
                        ' the new speed becomes the peak. Otherwise a quarter of the drop is added
                        ' back, and the peak falls by half the drop. Example: peak 1000 and new
                        ' value 100 give a shown speed of 325, and the peak becomes 550. Another
                        ' 100 then shows 212, and the peak becomes 326.
                        If SubIndex.PrevRx \ 2 <= CalcZSX1 Then
                            SubIndex.PrevRx = CalcZSX1
                        Else
                            CalcZSX3 = (SubIndex.PrevRx - CalcZSX1) \ 4
                            CalcZSX1 += CalcZSX3 'Згладжування піків 'Знижение скорости до погашения пика
                            SubIndex.PrevRx -= CalcZSX3 * 2
                            If SubIndex.PrevRx < 0 Then SubIndex.PrevRx = 0
                        End If
                        If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES = False Then
                            SubIndex.CurRx = CalcZSX1
                        End If
                        ' The byte counter restarts after each speed sample, so the next sample
                        ' covers only the bytes since this one.
                        SubIndex.FlowTrafficRx = 0
                        SubIndex.PrevFlowTimeRx = CurrentTime
                    Else
                        ' Same smoothing as the Rx branch, using PrevTx and CalcZSX2.
                        If SubIndex.PrevTx \ 2 <= CalcZSX2 Then
                            SubIndex.PrevTx = CalcZSX2
                        Else
                            CalcZSX4 = (SubIndex.PrevTx - CalcZSX2) \ 4
                            CalcZSX2 += CalcZSX4 'Згладжування піків 'Знижение скорости до погашения пика
                            SubIndex.PrevTx -= CalcZSX4 * 2
                            If SubIndex.PrevTx < 0 Then SubIndex.PrevTx = 0
                        End If
                        If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES = False Then
                            SubIndex.CurTx = CalcZSX2
                        End If
                        SubIndex.FlowTrafficTx = 0
                        SubIndex.PrevFlowTimeTx = CurrentTime
                    End If

                    ' The first time either speed goes above ActivityThreshold2, SecondStopAction
                    ' is set. For every address entry of the user that has an on or off
                    ' address-list ID on this connection, a change action is queued. The flag
                    ' keeps this from repeating on later samples.
                    If CalcZSX1 > ActivityThreshold2 Or CalcZSX2 > ActivityThreshold2 Then
                        If Usr.Billing.SecondStopAction = False Then
                            Usr.Billing.SecondStopAction = True
                            For ix = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim StmSubIndex As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(ix)
                                Dim ListID As String = StmSubIndex.GetOnUsersAdrListID(MyConnection.GUID)
                                If ListID.Length > 0 Then
                                    Dim D As New Core_Base.DelayedAction2(Nothing, StmSubIndex, Core_Base.DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(D, Parent)
                                End If

                                ListID = StmSubIndex.GetOffUsersAdrListID(MyConnection.GUID)
                                If ListID.Length > 0 Then
                                    Dim D As New Core_Base.DelayedAction2(Nothing, StmSubIndex, Core_Base.DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(D, Parent)
                                End If
                            Next
                        End If
                    End If
                    ' A non-dial-in user with no recorded source of activity is claimed by this
                    ' connection and marked connected once its speed reaches the threshold. This
                    ' happens only if the user is linked to the connection.
                    If Not Usr.Autorize.DialIn Then
                        If Usr.ActiveState.LastActivityFromTikGUID = 0 Then
                            If CalcZSX2 >= ActivityThreshold2 Or CalcZSX1 >= ActivityThreshold2 Then
                                If Usr.Billing.LinkedToTik3(MyConnection, False) Then
                                    Usr.ActiveState.LastActivityFromTikGUID = MyConnection.GUID
                                    Usr.Billing.Connected = True
                                    Usr.Billing.LastActiveTime2 = CurrentTime
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            If Not MyConnection.UseNetFlow Then Exit Sub
            ' With OnlyStaticPortNetFlow set, a flow is logged only if at least one port is 1024
            ' or lower.
            If MyConnection.OnlyStaticPortNetFlow Then If AtPort > 1024 And ToPort > 1024 Then Exit Sub
            If MyParams.FlowCollectorTime = 0 Then
                ' Shifts the port into the signed 16-bit range: port 80 becomes −32688 and port
                ' 65535 becomes 32767.
                Dim iUsrPort As Integer = UsrPort - 32768
                Dim UserHost As String = ""
                If MyParams.AutoResolveHostsInFlow Then
                    Dim HostItem As Core_Base.HostItem = Nothing
                    SyncLock ResolveCache
                        ' The resolve cache is searched under its own lock. On a miss, a reverse
                        ' lookup runs at once on this thread, and its result is stored in the
                        ' cache for later flows.
                        HostItem = FindInResolveCache(ResolveCache, UsrIp, ResolveCache.Count / 2, ResolveCache.Count / 2, ResolveCache.Count - 1, 0, 0)
                    End SyncLock
                    If Not IsNothing(HostItem) Then
                        UserHost = HostItem.Host
                    Else
                        'Add new HostItem here
                        HostItem = New Core_Base.HostItem(UsrIp, New Byte() {IP_arr(0), IP_arr(1), IP_arr(2), IP_arr(3)}, Nothing)
                        Dim WcRes As New Core_Base.MyWebClient
                        ' The lookup string joins the bytes in reverse order, from IP_arr(3) down
                        ' to IP_arr(0).
                        UserHost = ReverseIPLookup2(CStr(IP_arr(3)) & "." & CStr(IP_arr(2)) & "." & CStr(IP_arr(1)) & "." & CStr(IP_arr(0)), WcRes)
                        WcRes.Dispose()
                        WcRes = Nothing
                        HostItem.Host = UserHost
                        HostItem.Finished = True
                        HostItem.InsertInCache(False)
                    End If
                End If
                If Size > UInt32.MaxValue Then Size = UInt32.MaxValue 'Обрізаємо до формату SQL
                SyncLock Flow_Stack
                    ' Row columns in order: user ShortGUID2, Unix time, peer address integer,
                    ' shifted port, protocol byte, byte count, Acc_index, and the escaped host
                    ' name or NULL.
                    Flow_Stack.Add(String.Format("INSERT INTO `" & MyParams.CurTable & "` VALUES ({0},{1},{2},{3},{4},{5},{6},{7});", Usr.Autorize.ShortGUID2, DateToUNIXtime(Now), UsrIp, iUsrPort, ProtocolAndDirection, Size, SubIndex.Acc_index, If(String.IsNullOrEmpty(UserHost), "NULL", "'" & EscapeString(UserHost) & "'")))
                    Dim InsertBatchCount As Integer = Flow_Stack.Count
                    ' Rows are handed off in batches. If more than 10 seconds have passed since
                    ' the last handoff, the thread sleeps 222 ms while still holding the
                    ' Flow_Stack lock, so other callers wait and their rows go into the same
                    ' batch. Otherwise the row just stays queued. The writer's list is locked
                    ' inside the Flow_Stack lock, so this nesting order must be kept wherever both
                    ' are taken.
                    If (Now - LastWriteFastFlow).TotalSeconds > 10 Then
                        System.Threading.Thread.Sleep(222)
                    Else
                        If (Now - LastWriteFastFlow).TotalSeconds <= 10.2 Then Exit Sub
                    End If
                    LastWriteFastFlow = Now

                    If InsertBatchCount > 0 Then
                        Dim tmp(InsertBatchCount - 1) As String
                        ' Copies exactly the count taken under the lock, then removes that many
                        ' from the front.
                        Flow_Stack.CopyTo(0, tmp, 0, InsertBatchCount)
                        SyncLock BG_Worker.FlowWriterObj.Flow_Stack
                            BG_Worker.FlowWriterObj.Flow_Stack.AddRange(tmp)
                            Flow_Stack.RemoveRange(0, InsertBatchCount)
                        End SyncLock
                    End If
                End SyncLock
            Else
                ' Aggregation path. Each (peer address, port, protocol byte) has one
                ' LastMinuteFlowInfo2 entry that collects IN and OUT bytes. The list is kept
                ' sorted by FlowUNIQ so it can be bisected.
                If Not ActivityTriggered Then
                    Dim iUsrPort As Integer = UsrPort - 32768
                    Try
                        ' The key is built by joining the decimal strings. Example: address
                        ' 167772161, port 80 and protocol byte 6 give 167772161806.
                        Dim FlowUNIQ As Long = CLng(UsrIp.ToString & UsrPort.ToString & ProtocolAndDirection.ToString)
                        Dim LastCenter As Integer = -1
                        Dim LastMinuteFlow As LastMinuteFlowInfo2 = FastFindLastMinuteFlow_Core(FlowUNIQ, SubIndex.LastMinuteFlow2, 0, SubIndex.LastMinuteFlow2.Count - 1, LastCenter)
                        If Not IsNothing(LastMinuteFlow) Then
                            ' A match on the key is accepted only if address, port and protocol
                            ' byte also agree. If not, a full backward scan is made before a new
                            ' entry is added.
                            If LastMinuteFlow.IP = UsrIp Then
                                If LastMinuteFlow.Port = iUsrPort Then
                                    If LastMinuteFlow.ProtocolAndDirection = ProtocolAndDirection Then
                                        If DirectrionTrigger Then
                                            LastMinuteFlow.TrafSizeIN += Size
                                        Else
                                            LastMinuteFlow.TrafSizeOUT += Size
                                        End If
                                        LastMinuteFlow.ActionTime = Now
                                        ' Leaves the Try but still reaches the list-size check
                                        ' below; a match found by the fallback scan at 431 exits
                                        ' the sub without that check.
                                        Exit Try
                                    End If
                                End If
                            End If
                            WriteToLog("[dbg] Fast flow search error!", False)
                            For iiC0 As Integer = SubIndex.LastMinuteFlow2.Count - 1 To 0 Step -1
                                Dim TestLastMinuteFlowInfo = SubIndex.LastMinuteFlow2(iiC0)
                                If Not IsNothing(TestLastMinuteFlowInfo) Then
                                    If TestLastMinuteFlowInfo.IP = UsrIp Then
                                        If TestLastMinuteFlowInfo.Port = iUsrPort Then
                                            If TestLastMinuteFlowInfo.ProtocolAndDirection = ProtocolAndDirection Then
                                                If DirectrionTrigger Then
                                                    TestLastMinuteFlowInfo.TrafSizeIN += Size
                                                Else
                                                    TestLastMinuteFlowInfo.TrafSizeOUT += Size
                                                End If
                                                TestLastMinuteFlowInfo.ActionTime = Now
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        Dim TrafSizeIN As Long, TrafSizeOUT As Long
                        If DirectrionTrigger Then TrafSizeIN = Size Else TrafSizeOUT = Size
                        Dim NewFlow As New LastMinuteFlowInfo2(UsrIp, TrafSizeIN, TrafSizeOUT, iUsrPort, ProtocolAndDirection, Now, Nothing)
                        NewFlow.Host = AddToResolve(UsrIp, IP_arr, NewFlow)
                        If Not IsNothing(NewFlow) Then
                            SyncLock SubIndex.LastMinuteFlow2
                                ' Clamps the insert position from the search into 0..Count,
                                ' because the list may have changed size since the search.
                                If LastCenter < 0 Then LastCenter = 0 Else If LastCenter > SubIndex.LastMinuteFlow2.Count Then LastCenter = SubIndex.LastMinuteFlow2.Count
                                SubIndex.LastMinuteFlow2.Insert(LastCenter, NewFlow)
                            End SyncLock
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                    ' Once the list grows past MaxFlows, the first tenth of MaxFlows entries are
                    ' removed. These are the lowest keys, since the list is sorted. DropedSQL logs
                    ' the loss.
                    If SubIndex.LastMinuteFlow2.Count > MaxFlows Then
                        SyncLock SubIndex.LastMinuteFlow2
                            DropedSQL = True
                            SubIndex.LastMinuteFlow2.RemoveRange(0, MaxFlows / 10)
                        End SyncLock
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Bisects a list sorted by FlowUNIQ between StartPos and EndPos. Any Nothing entries met at
    ''' the probe point are removed, and the probe is retried. On a match it returns the entry and
    ''' sets LastCenter to one past its index. On a miss it returns Nothing and sets LastCenter to
    ''' the position where a new entry should be inserted, which ProcessFlow then clamps. Unlike
    ''' FastFindUSRindexFromIP, it takes the list lock itself for each probe.
    ''' </summary>
    Private Function FastFindLastMinuteFlow_Core(ByVal DstFlowUNIQ As Long, ByVal LastMinuteFlow2 As List(Of LastMinuteFlowInfo2), ByVal StartPos As Integer, ByVal EndPos As Integer, Optional ByRef LastCenter As Integer = -1) As LastMinuteFlowInfo2
        Dim Center As Integer = -1
        Try
            Dim I As Integer = EndPos - StartPos
            If I > 1 Then
                Center = Math.Floor((EndPos + StartPos) / 2)
                Dim TestOEIndex As LastMinuteFlowInfo2
                Dim CheckNextIndex As LastMinuteFlowInfo2
                Do
                    TestOEIndex = Nothing
                    CheckNextIndex = Nothing
                    SyncLock LastMinuteFlow2
                        ' The list can shrink between probes, because removals here and in
                        ' ProcessFlow run under the same lock; a probe past the end ends the
                        ' search with no insert position.
                        If Center >= LastMinuteFlow2.Count Then Return Nothing
                        TestOEIndex = LastMinuteFlow2(Center)
                        If IsNothing(TestOEIndex) Then
                            LastMinuteFlow2.RemoveAt(Center)
                            Continue Do
                        End If
                        If Center < LastMinuteFlow2.Count - 1 Then
                            CheckNextIndex = LastMinuteFlow2(Center + 1)
                        Else
                            ' At the last index the entry is compared with itself, so the
                            ' neighbour test below cannot read past the end.
                            CheckNextIndex = TestOEIndex
                        End If
                        If IsNothing(CheckNextIndex) Then
                            LastMinuteFlow2.RemoveAt(Center + 1)
                            Continue Do
                        End If
                        Exit Do
                    End SyncLock
                Loop
                If TestOEIndex.FlowUNIQ = DstFlowUNIQ Then
                    LastCenter = Center + 1
                    Return TestOEIndex
                ElseIf LastMinuteFlow2.Count > Center + 1 AndAlso CheckNextIndex.FlowUNIQ = DstFlowUNIQ Then
                    LastCenter = Center + 2
                    Return CheckNextIndex
                ElseIf TestOEIndex.FlowUNIQ < DstFlowUNIQ Then
                    Return FastFindLastMinuteFlow_Core(DstFlowUNIQ, LastMinuteFlow2, Center, EndPos, LastCenter)
                Else
                    Return FastFindLastMinuteFlow_Core(DstFlowUNIQ, LastMinuteFlow2, StartPos, Center, LastCenter)
                End If
            Else
                SyncLock LastMinuteFlow2
                    For Pos = StartPos To EndPos
                        If Pos >= LastMinuteFlow2.Count Then Exit For
                        Dim TestOEIndex = LastMinuteFlow2(Pos)
                        If Not IsNothing(TestOEIndex) Then
                            If LastMinuteFlow2.Count > Pos AndAlso TestOEIndex.FlowUNIQ = DstFlowUNIQ Then
                                LastCenter = Pos + 1
                                Return TestOEIndex
                            End If
                        End If
                    Next
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Center is still -1 after the linear scan found nothing, and this turns that last range
        ' into an insert position. Example: a final range of 4 to 5 gives Center 4 and an insert
        ' at 5. A list with one entry gives 0 or 1 by comparing with its key.
        If Center < 0 Then
            Dim LastMinuteFlowFirstUNIQ As Long = 0
            ' Starts as a large ceiling and is replaced by the last entry's key whenever the list
            ' has two or more non-null ends.
            Dim LastMinuteFlowLastUNIQ As Long = 99999999999999999
            SyncLock LastMinuteFlow2
                If LastMinuteFlow2.Count > 0 Then
                    If LastMinuteFlow2.Count > 1 Then
                        Dim LastMinuteFlowFirst As LastMinuteFlowInfo2 = LastMinuteFlow2(0)
                        Dim LastMinuteFlowLast As LastMinuteFlowInfo2 = LastMinuteFlow2(LastMinuteFlow2.Count - 1)
                        If Not IsNothing(LastMinuteFlowFirst) And Not IsNothing(LastMinuteFlowLast) Then
                            LastMinuteFlowFirstUNIQ = LastMinuteFlowFirst.FlowUNIQ
                            LastMinuteFlowLastUNIQ = LastMinuteFlowLast.FlowUNIQ
                            Center = Math.Floor((EndPos + StartPos) / 2)
                            If DstFlowUNIQ < LastMinuteFlowFirstUNIQ Then
                                Center = 0
                            ElseIf DstFlowUNIQ > LastMinuteFlowLastUNIQ Then
                                Center = LastMinuteFlow2.Count
                            Else
                                Center += 1
                            End If
                        End If
                    Else
                        ' With a single entry, a key smaller than that entry's key goes before it
                        ' (0); any other key, or a Nothing entry, goes after it (1).
                        Center = If(Not IsNothing(LastMinuteFlow2(0)) AndAlso DstFlowUNIQ < LastMinuteFlow2(0).FlowUNIQ, 0, 1)
                    End If
                Else
                    Center = 0
                End If
            End SyncLock
        End If
        LastCenter = Center
        Return Nothing
    End Function
    ''' <summary>
    ''' Backing field for DropedSQL.
    ''' </summary>
    Private _DropedSQL As Boolean = False
    ''' <summary>
    ''' Logs the slow-database message only when the value changes; in the code here it is only ever
    ''' set to True, so the message appears on the first drop.
    ''' </summary>
    Private Property DropedSQL As Boolean
        Get
            Return _DropedSQL
        End Get
        Set(ByVal value As Boolean)
            If value <> _DropedSQL Then
                WriteToLog("Slow NetFlow DB performance! Droped some records!", False)
            End If
            _DropedSQL = value
        End Set
    End Property
    Public Sub New()

    End Sub
End Class
End Namespace
