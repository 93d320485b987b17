' Runs one sync pass for a router connection and turns a LAN list definition into queued firewall
' address-list commands. Go runs CheckStates over UsersArray when MyParams is initialized, then
' always clears the SyncStarted, Quick and OnlyFirewallFilters flags. old_EDIT_LAN_LIST compares
' the entries the router already holds for a list with the wanted networks and hosts, using
' MyParams.HostIPCache for host addresses, and builds add, set and remove commands. Every batch it
' builds goes to ProcessDelayed, which appends it to the parent controller's DelayedActions.
' FindIn is a bounded recursive search of a sorted ULong list.
Imports System.Text
Namespace ZentaLia
Partial Friend Class SyncStates
    Private _SyncStarted As Boolean
    Friend Property Back_MT_Controller As MT_Controller
    ''' <summary>
    ''' Nothing for a Date is its default value, so this holds the minimum date until Go stamps it.
    ''' </summary>
    Friend StartedAt As Date = Nothing
    Friend OnlyActionList As New List(Of SyncActions)
    Friend HandOnState As Integer = -1

    Private MyMangleRAW As New List(Of String)
    Friend QueueRAW_Global As New List(Of String)
    Private PPPprofiles As New List(Of String)
    Private UsersOnThisTik As New List(Of User)
    Private AdrS As New List(Of MTRI)
    Private SQ_Middle_Time As Single = 0
    ''' <summary>
    ''' Go sets this back to False at the end of every pass.
    ''' </summary>
    Friend Property Quick As Boolean = False

    ''' <summary>
    ''' Go clears this when it finishes, whether or not the sync threw.
    ''' </summary>
    Friend Property SyncStarted As Boolean
        Get
            Return _SyncStarted
        End Get
        Set(value As Boolean)
            _SyncStarted = value
        End Set
    End Property

    ''' <summary>
    ''' When MyParams is initialized, this stamps StartedAt, checks UsersArray and then queues
    ''' CREATE_NETFLOW_TARGET on the parent's ActionStack. Exceptions are logged and swallowed, and
    ''' the resets after the Try always run, so a failed pass still clears SyncStarted and Quick and
    ''' lifts the firewall-filters-only restriction.
    ''' </summary>
    Friend Sub Go()
        Try
            If MyParams.Initialized Then
                StartedAt = Now
                CheckStates(UsersArray)
                Back_MT_Controller.Parent.ActionStack.Add("CREATE_NETFLOW_TARGET")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        SyncStarted = False
        Quick = False
        ' List.Remove drops only the first OnlyFirewallFilters entry, so if the value was added
        ' twice one copy stays.
        OnlyActionList.Remove(SyncActions.OnlyFirewallFilters)
    End Sub


    ''' <summary>
    ''' The commands are appended in the order they were built. If this fails, the error is logged
    ''' and that batch is dropped.
    ''' </summary>
    Public Sub ProcessDelayed(tmpDelayedActions As List(Of StringBuilder))
        Try
            Back_MT_Controller.Parent.DelayedActions.AddRange(tmpDelayedActions)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Params(0) is the list name to write, Params(1) is the name the router entries carry now
    ''' (empty means unchanged), Params(2) holds the LF-separated networks and host names, and
    ''' Params(3) is the LAN GUID as a number. AddressLists holds the router's current entries.
    ''' Commands are only collected in tmpDelayedActions and handed to ProcessDelayed.
    ''' </summary>
    Friend Sub old_EDIT_LAN_LIST(Params() As String, AddressLists As List(Of MTRI), MyConnection As Settings.Connection)
        Dim tmpDelayedActions As New List(Of StringBuilder)
        Try


            Dim LansArr As New List(Of LAN_LIST_INFO_CLASS)
            Dim dTmp As Date
            Dim dStart As Date
            Dim TotalSecs1 As Single
            Dim TotalSecs2 As Single

            For Each interf In Params(2).Replace(" ", "").ToUpper.Split(vbLf)
                interf = interf.Trim
                If interf.Length > 2 Then
                    Dim tmpRes As New LAN_LIST_INFO_CLASS
                    tmpRes.LI = interf
                    ' The hash is masked to its low 32 bits, so a negative hash becomes a large
                    ' positive ULong; for example, -1 becomes 4294967295. This value is compared
                    ' with each router entry's address_Hash_Int.
                    tmpRes.LI_Hash_Int = CULng(interf.GetHashCode And &HFFFFFFFFL)
                    tmpRes.IsHostA = IsHost(interf)
                    LansArr.Add(tmpRes)
                End If
            Next

            dStart = Now '
            ' An empty old name means no rename: both names become equal, so RenameGroup is False.
            If String.IsNullOrEmpty(Params(1)) And Not String.IsNullOrEmpty(Params(0)) Then Params(1) = Params(0)
            Dim HASHLists_INT = Params(1).ToUpper.GetHashCode() '
            Dim RenameGroup As Boolean = Params(0) <> Params(1) '
            Dim AddressLists_With_This_List_Name As New List(Of MTRI) '
            Dim AddressLists_ADDRESS_INT_HASH As New List(Of ULong) '
            Dim AddressLists_COMMENT_INT_HASH As New List(Of Integer) '
            If String.IsNullOrEmpty(Params(1)) Then Exit Sub
            ' Entries are matched by the hash of the upper-cased old name. The three lists are
            ' filled together, so an index found in either hash list points to the same entry in
            ' AddressLists_With_This_List_Name.
            For i = AddressLists.Count - 1 To 0 Step -1
                If AddressLists(i).ListUP_IntHash = HASHLists_INT Then
                    AddressLists_With_This_List_Name.Add(AddressLists(i))
                    AddressLists_ADDRESS_INT_HASH.Add(AddressLists(i).address_Hash_Int)
                    AddressLists_COMMENT_INT_HASH.Add(AddressLists(i).CommentIntHash)
                End If
            Next
            Dim MyLanIndex As Integer = FindIndexCore.FindLanIndexFromGUID(CLng(Params(3)))
            ' If the LAN exists but this connection's GUID is not among its linked routers, every
            ' entry under the old name is removed and the method returns early. Bad-host and
            ' white-host LANs skip that removal and carry on with the normal comparison below.
            If MyLanIndex > -1 Then
                If Not MyParams.LansList(MyLanIndex).LinkedToTik.IndexOf(MyConnection.GUID) >= 0 Then
                    If (MyParams.LansList(MyLanIndex).IsBadHosts) Or
                        (MyParams.LansList(MyLanIndex).IsWhiteHosts) Then
                        'Add/remove feature to out of conection lans
                    Else
                        For i = AddressLists_With_This_List_Name.Count - 1 To 0 Step -1
                            Dim tb As New StringBuilder
                            tb.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                            tb.Append(ReturnWithLen($"=numbers={AddressLists_With_This_List_Name(i).ID}") & vbNullChar)
                            tmpDelayedActions.Add(tb)
                        Next
                        ' The batch is flushed here because Exit Sub bypasses the ProcessDelayed
                        ' call at the end.
                        ProcessDelayed(tmpDelayedActions)
                        Exit Sub
                    End If
                End If
            End If
            dTmp = Now '
            Dim ToRemove As New List(Of String) '
            For i = 0 To LansArr.Count - 1
                Try
                    If Not LansArr(i).IsHostA Then 'FIND TARGET LISTS ADD DATA AND RENAME
                        ' A network missing from the router is added under Params(0). A network
                        ' already present is rewritten only when the list is being renamed: the
                        ' set moves it to Params(0) and restamps the LAN comment.
                        Dim tmpAddressIndex As Integer = AddressLists_ADDRESS_INT_HASH.IndexOf(LansArr(i).LI_Hash_Int)
                        If tmpAddressIndex < 0 Then 'Not found adress
                            Dim tmpSB As New StringBuilder
                            tmpSB.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                            tmpSB.Append(ReturnWithLen($"=list={Params(0)}"))
                            tmpSB.Append(ReturnWithLen("=comment=MIKROBILL_LAN_LIST"))
                            tmpSB.Append(ReturnWithLen($"=address={LansArr(i).LI}") & vbNullChar)
                            tmpDelayedActions.Add(tmpSB)
                        Else  'Fount address
                            If RenameGroup Then
                                Dim tmpSB As New StringBuilder
                                tmpSB.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                tmpSB.Append(ReturnWithLen($"=numbers={AddressLists_With_This_List_Name(tmpAddressIndex).ID}"))
                                tmpSB.Append(ReturnWithLen("=comment=MIKROBILL_LAN_LIST"))
                                tmpSB.Append(ReturnWithLen($"=list={Params(0)}") & vbNullChar)
                                tmpDelayedActions.Add(tmpSB)
                            End If
                        End If
                    Else 'FIND TARGET LISTS ADD(not need to rename) HOST DATA
                        ' Host lines are never added in this loop. It only marks for removal the
                        ' entries carrying this host's comment whose address is no longer among
                        ' the host's resolved addresses; additions come from the HostIPCache pass
                        ' further down.
                        Dim MyNewHash As Integer = $"MIKROBILL_HOST_{LansArr(i).LI}".GetHashCode 'ANY INDEX#1
                        For u = AddressLists_With_This_List_Name.Count - 1 To 0 Step -1
                            Dim bxd As MTRI = AddressLists_With_This_List_Name(u)
                            If bxd.CommentIntHash = MyNewHash Then
                                Dim FountIPIndex As Boolean = False
                                For iz = MyParams.HostIPCache.Count - 1 To 0 Step -1
                                    Dim c4 = MyParams.HostIPCache(iz)
                                    If Not IsNothing(c4) Then
                                        If CUInt(c4.SrcHost_Int) = LansArr(i).LI_Hash_Int Then
                                            For ix = c4.host.AddressList.Length - 1 To 0 Step -1
                                                If Equals(c4.host.AddressList(ix), New Net.IPAddress(bxd.address3)) Then
                                                    FountIPIndex = True
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                                If Not FountIPIndex Then ToRemove.Add(bxd.ID)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            TotalSecs1 = (Now - dTmp).TotalSeconds '
            TotalSecs2 = (Now - dStart).TotalSeconds '
            Dim ToDebug2 As String = ""
            dTmp = Now '
            Dim HashToCheck As Integer = "MIKROBILL_LAN_LIST".GetHashCode 'ANY INDEX#2
            ' The loop walks backwards because stale entries are removed from the working list as
            ' it goes. Dropping them also makes the HostIPCache pass below treat their addresses
            ' as absent, so it can queue current ones.
            For i = AddressLists_With_This_List_Name.Count - 1 To 0 Step -1
                Try
                    Dim bxd = AddressLists_With_This_List_Name(i)
                    If bxd.CommentIntHash = HashToCheck Then
                        '1. MIKROBILL_LAN_LIST
                        Dim tmpIndex As Integer = -1
                        For u = 0 To LansArr.Count - 1
                            If LansArr(u).LI_Hash_Int = bxd.address_Hash_Int Then
                                tmpIndex = u : Exit For
                            End If
                        Next
                        ' A LAN_LIST entry survives only if its address hash matches one of the
                        ' wanted networks.
                        If tmpIndex = -1 Then ToRemove.Add(bxd.ID) : AddressLists_With_This_List_Name.RemoveAt(i)

                    ElseIf bxd.Comment.StartsWith("MIKROBILL_HOST_") Then
                        '2.MIKROBILL_HOST_
                        Dim CommentToCheck As String = bxd.Comment.Replace("MIKROBILL_HOST_", "").ToUpper
                        Dim tmpIndex As Integer = -1
                        For u = 0 To LansArr.Count - 1
                            If LansArr(u).LI = bxd.HostName Then
                                tmpIndex = u : Exit For
                            End If
                        Next
                        ' A host entry is removed when its host name is no longer among the wanted
                        ' lines. Otherwise its address must still appear in the cache for that
                        ' host.
                        If tmpIndex = -1 Then ToRemove.Add(bxd.ID) : AddressLists_With_This_List_Name.RemoveAt(i) : Continue For
                        Dim CommentToCheck_INT As Integer = CommentToCheck.GetHashCode 'ANY INDEX#1
                        Dim isi = False
                        For u = MyParams.HostIPCache.Count - 1 To 0 Step -1
                            Dim cx = MyParams.HostIPCache.Item(u)
                            If Not IsNothing(cx) Then
                                If cx.SrcHostUP_Int = CommentToCheck_INT Then
                                    For o = MyParams.HostIPCache(u).host.AddressList.Length - 1 To 0 Step -1
                                        If Equals(cx.host.AddressList(o), New Net.IPAddress(bxd.address3)) Then
                                            isi = True : Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        If Not isi Then
                            ' The first pass may already have queued this ID, so the Contains
                            ' check keeps the same remove from being queued twice.
                            If Not ToRemove.Contains(bxd.ID) Then ToRemove.Add(bxd.ID)
                            AddressLists_With_This_List_Name.RemoveAt(i) : Continue For
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            TotalSecs1 = (Now - dTmp).TotalSeconds '
            TotalSecs2 = (Now - dStart).TotalSeconds '
            '-----------------------HostsCache
            For i = MyParams.HostIPCache.Count - 1 To 0 Step -1
                Try
                    ' The bound is re-checked before each read of HostIPCache.
                    If MyParams.HostIPCache.Count - 1 < i Then Continue For
                    If IsNothing(MyParams.HostIPCache(i).host) Then Continue For
                    If IsNothing(MyParams.HostIPCache(i).host.AddressList) Then Continue For

                    For ix = MyParams.HostIPCache(i).host.AddressList.Length - 1 To 0 Step -1
                        If IsNothing(MyParams.HostIPCache(i).host.AddressList(ix)) Then Continue For
                        ' Cache entries whose source host is empty or a single character are
                        ' skipped.
                        If MyParams.HostIPCache(i).SrcHost.Length > 1 Then
                            Dim isi = False
                            For o = AddressLists_With_This_List_Name.Count - 1 To 0 Step -1
                                If Equals(MyParams.HostIPCache(i).host.AddressList(ix), New Net.IPAddress(AddressLists_With_This_List_Name(o).address3)) Then
                                    isi = True : Exit For
                                End If
                            Next
                            ' An address is added only when three things hold: no remaining entry
                            ' of the list has it, it is IPv4, and the cache entry belongs to list
                            ' Params(0). For example, a host that resolves to one IPv4 and one
                            ' IPv6 address yields at most one add.
                            If Not isi Then
                                If MyParams.HostIPCache(i).host.AddressList(ix).AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                                    If MyParams.HostIPCache(i).SrcLanList = Params(0) Then
                                        Dim tmpSB As New StringBuilder
                                        tmpSB.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                                        tmpSB.Append(ReturnWithLen($"=comment=MIKROBILL_HOST_{MyParams.HostIPCache(i).SrcHostUP}"))
                                        tmpSB.Append(ReturnWithLen($"=list={Params(0)}"))
                                        tmpSB.Append(ReturnWithLen($"=address={MyParams.HostIPCache(i).host.AddressList(ix).ToString}") & vbNullChar)
                                        tmpDelayedActions.Add(tmpSB)
                                    End If
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            '-----------------------Do remove
            For Each Line In ToRemove
                Try
                    Dim tb As New StringBuilder
                    tb.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                    tb.Append(ReturnWithLen($"=numbers={Line}") & vbNullChar)
                    tmpDelayedActions.Add(tb)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            AddressLists_With_This_List_Name.Clear() : AddressLists_With_This_List_Name = Nothing
            TotalSecs2 = (Now - dStart).TotalSeconds '
            ToDebug2 = ""
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' This also runs after an exception part-way through, so commands built before the error
        ' are still handed over.
        ProcessDelayed(tmpDelayedActions)
    End Sub

    ''' <summary>
    ''' Arr must be sorted ascending for the halving to work. Each call steps from StartPos toward
    ''' EndRangePos by half the gap. When the step shrinks to nothing, it falls back to a linear
    ''' check from StartPos-11 to StartPos+11, so a value farther than that from the last probe is
    ''' reported missing. Once iter exceeds 33, the search gives up with False.
    ''' </summary>
    Public Function FindIn(Arr As List(Of ULong), SearchVal As ULong, StartPos As Integer, PrevStartPos As Integer, EndRangePos As Integer, iter As Integer) As Boolean
        Try
            If iter > 33 Then Return False
            iter += 1
            Dim HashMiddle As ULong
            ' A start position outside the list ends the search with False.
            If StartPos >= 0 And StartPos < Arr.Count Then
                HashMiddle = Arr.Item(StartPos)
            Else
                Return False
            End If
            While StartPos < Arr.Count
                If SearchVal < HashMiddle Then
                    ' The / operator gives a Double, which is rounded half-to-even when stored in
                    ' an Integer. Example with Arr = 10,20,...,110 (11 items), SearchVal 30,
                    ' StartPos 5 and EndRangePos 10: the middle value is 60, and halfPos = 5 +
                    ' (5-10)/2 = 2.5, which rounds to 2. EndRangePos becomes 5, and the next call
                    ' finds 30 at index 2.
                    Dim halfPos As Integer = StartPos + ((StartPos - EndRangePos) / 2)
                    If halfPos >= StartPos Then
                        ' A halfPos that is not left of StartPos means the range leaves no room to
                        ' move, so only the window of 11 places on each side is checked. Indexes
                        ' outside the list are skipped.
                        Dim ArrSearchStartPos As Integer = StartPos - 11
                        Dim ArrSearchEndPos As Integer = StartPos + 11
                        For i = ArrSearchStartPos To ArrSearchEndPos
                            If i >= 0 And i < Arr.Count Then
                                If Arr.Item(i) = SearchVal Then Return True
                            End If
                        Next
                        Return False
                    End If
                    If halfPos < 0 Then halfPos = 0
                    EndRangePos = StartPos
                    Return FindIn(Arr, SearchVal, halfPos, StartPos, EndRangePos, iter)
                ElseIf SearchVal = HashMiddle Then
                    Return True
                Else 'SearchVal > HashMiddle 
                    ' Example with the same list, SearchVal 80, StartPos 5 and EndRangePos 10:
                    ' halfPos = 5 + 2.5, which rounds to 8 (value 90). Since 80 < 90, the next
                    ' call moves to 8 + (8-10)/2 = 7 and finds 80 there.
                    Dim halfPos As Integer = StartPos + ((EndRangePos - StartPos) / 2)
                    If halfPos <= StartPos Then
                        Dim ArrSearchStartPos As Integer = StartPos - 11
                        Dim ArrSearchEndPos As Integer = StartPos + 11
                        For i = ArrSearchStartPos To ArrSearchEndPos
                            If i >= 0 And i < Arr.Count Then
                                If Arr.Item(i) = SearchVal Then Return True
                            End If
                        Next
                        Return False
                    End If
                    Return FindIn(Arr, SearchVal, halfPos, StartPos, EndRangePos, iter)
                End If
            End While
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        ' Every branch inside the loop returns, so this line is reached only after an exception
        ' has been logged.
        Return False
    End Function

End Class
End Namespace
