' Runs one pass of router state checking and turns a LAN list edit into queued RouterOS firewall
' address-list commands. Go calls CheckStates for the users when the parameters are initialized
' and queues a NETFLOW target action on the parent controller. Whatever happens, it then clears
' the sync flags so another pass can start. old_EDIT_LAN_LIST compares the wanted entries of one
' LAN list with the router's current address-list rows and builds add, set and remove command
' sentences into a local list. ProcessDelayed appends those sentences to the parent controller's
' DelayedActions, so nothing is sent from here. Much of the matching relies on string hash codes
' instead of direct string comparison.
Namespace ZentaLia
Partial Class SyncStates
    Friend Property Back_MT_Controller As MT_Controller

    Private _SyncStarted As Boolean
    Friend Property SyncStarted As Boolean
        Get
            Return _SyncStarted
        End Get
        Set(value As Boolean)
            _SyncStarted = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing for a Date is DateTime.MinValue, so this keeps that value until Go runs with
    ''' initialized parameters.
    ''' </summary>
    Friend StartedAt As Date = Nothing
    Friend OnlyActionList As New List(Of SyncStates.SyncActions)

    ''' <summary>
    ''' Starts at -1.
    ''' </summary>
    Friend HandOnState As Integer = -1

    Friend Property Quick As Boolean = False

    ''' <summary>
    ''' The flag resets after the Try run even when CheckStates throws, so a failed pass never
    ''' leaves SyncStarted stuck at True. List.Remove drops only the first OnlyFirewallFilters entry
    ''' and does nothing if there is none.
    ''' </summary>
    Friend Sub Go()
        Try
            If MyParams.Initialized Then
                StartedAt = Now
                CheckStates(UsersArray)
                Back_MT_Controller.Parent.ActionStack.Add("CREATE_NETFLOW_TARGET")
            End If
        Catch ex As Exception
            ErrorToLog(ex) : End Try

        SyncStarted = False
        Quick = False
        OnlyActionList.Remove(SyncActions.OnlyFirewallFilters)
    End Sub

    ''' <summary>
    ''' Hands a batch over by appending it to the parent's queue in order. If that fails, the error
    ''' is logged and the whole batch is dropped.
    ''' </summary>
    Public Sub ProcessDelayed(tmpDelayedActions As List(Of System.Text.StringBuilder))
        Try
            Back_MT_Controller.Parent.DelayedActions.AddRange(tmpDelayedActions)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Params(0) is the target list name and Params(1) the list name currently on the router.
    ''' Params(2) holds the entries separated by line feeds, and Params(3) is the number used to
    ''' look up the LAN. Commands are queued in this order: adds and sets for plain entries, then
    ''' adds for resolved host addresses, then all removals.
    ''' </summary>
    Friend Sub old_EDIT_LAN_LIST(Params() As String, AddressLists As List(Of MTRI), MyConnection As Settings.Connection)
        Dim DelayedActions As New List(Of System.Text.StringBuilder)
        Try
            Dim LanLinks_tmp_Sorted As New List(Of LAN_LIST_INFO_CLASS)
            ' Spaces are stripped and the text is uppercased before splitting. The Trim below then
            ' removes any carriage return left from CRLF input, and entries of two characters or
            ' fewer are ignored.
            Dim tmpLans As String() = Params(2).Replace(" ", "").ToUpper.Split(vbLf)
            Dim aI As Integer = 0
            For Each NewLan_tmp As String In tmpLans
                NewLan_tmp = NewLan_tmp.Trim
                If NewLan_tmp.Length > 2 Then
                    Dim mFlags As New LAN_LIST_INFO_CLASS
                    mFlags.LI = NewLan_tmp
                    ' The Integer hash is sign-extended to Long and masked to its low 32 bits,
                    ' giving an unsigned value. For example, a hash of -1 becomes &HFFFFFFFF =
                    ' 4294967295, which address_Hash_Int is compared against.
                    mFlags.LI_Hash_Int = CULng(NewLan_tmp.GetHashCode And &HFFFFFFFFL)
                    mFlags.IsHostA = IsHost(NewLan_tmp)
                    LanLinks_tmp_Sorted.Add(mFlags)
                End If
            Next

            Dim STime As Date = Now
            ' When no old name is given, the edit is treated as working on the target list itself,
            ' so isListNameChanger is False.
            If String.IsNullOrEmpty(Params(1)) And Not String.IsNullOrEmpty(Params(0)) Then Params(1) = Params(0)
            Dim Params1_Hash_Int As Integer = Params(1).ToUpper.GetHashCode
            Dim isListNameChanger As Boolean = (Params(0) <> Params(1))

            Dim NEW_MT_RI_List_tmp As New List(Of MTRI)
            Dim NEW_MT_RI_List_tmp_Hashes As New List(Of ULong)
            Dim NEW_MT_RI_List_tmp_CommentHashes As New List(Of Integer)

            ' With both names empty there is nothing to match, and the sub leaves before anything
            ' is queued.
            If String.IsNullOrEmpty(Params(1)) Then
                Return
            End If
            ' Walking backwards means the collected rows, hashes and comment hashes sit in reverse
            ' order but stay index-aligned with each other, which the IndexOf lookup below depends
            ' on.
            For aI = AddressLists.Count - 1 To 0 Step -1
                If AddressLists(aI).ListUP_IntHash = Params1_Hash_Int Then
                    NEW_MT_RI_List_tmp.Add(AddressLists(aI))
                    NEW_MT_RI_List_tmp_Hashes.Add(AddressLists(aI).address_Hash_Int)
                    NEW_MT_RI_List_tmp_CommentHashes.Add(AddressLists(aI).CommentIntHash)
                End If
            Next

            Dim LansList_ID As Integer = FindIndexCore.FindLanIndexFromGUID(CLng(Params(3)))
            If LansList_ID > -1 Then
                ' If the LAN is not linked to this connection and is neither a bad-hosts nor a
                ' white-hosts list, every matched row is queued for removal. The sub then returns
                ' at once, skipping all add and set logic.
                If MyParams.LansList(LansList_ID).LinkedToTik.IndexOf(MyConnection.GUID) < 0 Then
                    If MyParams.LansList(LansList_ID).IsBadHosts = True Or MyParams.LansList(LansList_ID).IsWhiteHosts = True Then
                        'nothing to do
                    Else
                        For aI = NEW_MT_RI_List_tmp.Count - 1 To 0 Step -1
                            Dim tmpActThis As New System.Text.StringBuilder
                            tmpActThis.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                            ' Each word goes through ReturnWithLen, and the trailing vbNullChar
                            ' closes the command sentence.
                            tmpActThis.Append(ReturnWithLen("=numbers=" & NEW_MT_RI_List_tmp(aI).ID) & vbNullChar)
                            DelayedActions.Add(tmpActThis)
                        Next
                        ProcessDelayed(DelayedActions)
                        Return
                    End If
                End If
            End If

            Dim SS3Time As Date = Now
            Dim RemoveIDsList As New List(Of String)
            For I3 = 0 To LanLinks_tmp_Sorted.Count - 1
                Try
                    ' Plain addresses are matched by hash against the existing rows. Host names
                    ' are handled in the Else branch by checking their resolved addresses instead.
                    If LanLinks_tmp_Sorted(I3).IsHostA = False Then
                        Dim ListHashPos As Integer = NEW_MT_RI_List_tmp_Hashes.IndexOf(LanLinks_tmp_Sorted(I3).LI_Hash_Int)

                        If ListHashPos < 0 Then
                            'не нашли подходящий список
                            Dim SendAddRow As New System.Text.StringBuilder
                            SendAddRow.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                            SendAddRow.Append(ReturnWithLen("=list=" & Params(0)))
                            SendAddRow.Append(ReturnWithLen("=comment=ELDATOR_LAN_LIST"))
                            SendAddRow.Append(ReturnWithLen("=address=" & LanLinks_tmp_Sorted(I3).LI) & vbNullChar)
                            DelayedActions.Add(SendAddRow)

                        Else
                            'нашли подходящий список
                            If isListNameChanger = True Then
                                Dim tmpList = NEW_MT_RI_List_tmp(ListHashPos)
                                Dim SendAddRow As New System.Text.StringBuilder
                                SendAddRow.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                SendAddRow.Append(ReturnWithLen("=numbers=" & tmpList.ID))
                                SendAddRow.Append(ReturnWithLen("=comment=ELDATOR_LAN_LIST"))
                                SendAddRow.Append(ReturnWithLen("=list=" & Params(0)) & vbNullChar)
                                DelayedActions.Add(SendAddRow)
                            End If
                        End If
                    Else
                        'check host availability
                        Dim CommentArpHash = ("ELDATOR_HOST_" & LanLinks_tmp_Sorted(I3).LI).GetHashCode
                        For Ix = NEW_MT_RI_List_tmp.Count - 1 To 0 Step -1
                            Dim tmpListRow = NEW_MT_RI_List_tmp(Ix)
                            If tmpListRow.CommentIntHash <> CommentArpHash Then Continue For
                            Dim IsArpFind As Boolean = False

                            For I4 = MyParams.HostIPCache.Count - 1 To 0 Step -1
                                Dim tmpelement As HostToResolve = MyParams.HostIPCache(I4)
                                If IsNothing(tmpelement) Then Continue For
                                If CUInt(tmpelement.SrcHost_Int) <> LanLinks_tmp_Sorted(I3).LI_Hash_Int Then Continue For

                                For tmpI = tmpelement.host.AddressList.Length - 1 To 0 Step -1
                                    If Object.Equals(tmpelement.host.AddressList(tmpI), New System.Net.IPAddress(tmpListRow.address3)) Then
                                        IsArpFind = True
                                        Exit For
                                    End If
                                Next
                            Next
                            ' A host row whose address no cached resolution of that host still
                            ' returns is marked for removal.
                            If IsArpFind = False Then
                                RemoveIDsList.Add(tmpListRow.ID)
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

            Dim SS5Time As Single = CSng((Now - SS3Time).TotalSeconds)

            Dim SS4Time As Single = CSng((Now - STime).TotalSeconds)
            Dim SSSTRR As String = ""

            Dim SS1Time As Date = Now
            Dim Params0HashInt = "ELDATOR_LAN_LIST".GetHashCode
            ' This second pass covers every remaining row and leaves rows with other comments
            ' untouched. Removing at aI while walking backwards keeps the lower indices valid. A
            ' removed row no longer counts as existing in the add pass below, so its address can
            ' be queued again if a host still resolves to it.
            For aI = NEW_MT_RI_List_tmp.Count - 1 To 0 Step -1
                Try
                    Dim listRow = NEW_MT_RI_List_tmp(aI)

                    If listRow.CommentIntHash = Params0HashInt Then
                        Dim LanListPosNum As Integer = -1
                        For aJ = 0 To LanLinks_tmp_Sorted.Count - 1
                            If LanLinks_tmp_Sorted(aJ).LI_Hash_Int = listRow.address_Hash_Int Then
                                LanListPosNum = aJ
                                Exit For
                            End If
                        Next
                        ' A row carrying the LAN list comment whose address is no longer among the
                        ' entries gets removed.
                        If LanListPosNum = -1 Then
                            RemoveIDsList.Add(listRow.ID)
                            NEW_MT_RI_List_tmp.RemoveAt(aI)
                        End If

                    ElseIf listRow.Comment.StartsWith("ELDATOR_HOST_") Then
                        Dim LanListHostName As String = listRow.Comment.Replace("ELDATOR_HOST_", "").ToUpper
                        Dim LanListPosNum As Integer = -1
                        For aJ = 0 To LanLinks_tmp_Sorted.Count - 1
                            ' The host row is kept only if some entry still names its host.
                            ' Otherwise it is removed and the row is skipped.
                            If LanLinks_tmp_Sorted(aJ).LI = listRow.HostName Then
                                LanListPosNum = aJ
                                Exit For
                            End If
                        Next
                        If LanListPosNum = -1 Then
                            RemoveIDsList.Add(listRow.ID)
                            NEW_MT_RI_List_tmp.RemoveAt(aI)
                            Continue For
                        End If


                        Dim LanListHostNameHash = LanListHostName.GetHashCode
                        For aJ = MyParams.HostIPCache.Count - 1 To 0 Step -1
                            Dim tmpHClass As HostToResolve = MyParams.HostIPCache(aJ)
                            If IsNothing(tmpHClass) Then Continue For
                            If tmpHClass.SrcHostUP_Int = LanListHostNameHash Then
                                For BI = MyParams.HostIPCache(aJ).host.AddressList.Length - 1 To 0 Step -1
                                    ' One matching resolved address is enough to keep the row. The
                                    ' jump lands on the Next, skipping the removal below.
                                    If Object.Equals(tmpHClass.host.AddressList(BI), New System.Net.IPAddress(listRow.address3)) Then GoTo NextListRow 'OK
                                Next
                            End If
                        Next
                        ' The ID is checked before adding because the first pass may already have
                        ' listed this row.
                        If Not RemoveIDsList.Contains(listRow.ID) Then RemoveIDsList.Add(listRow.ID)
                        NEW_MT_RI_List_tmp.RemoveAt(aI)
                        Continue For
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
NextListRow:
            Next

            Dim SS2Time As Single = CSng((Now - SS1Time).TotalSeconds)

            Dim SS22Time As Single = CSng((Now - STime).TotalSeconds)

            ' Each cached resolution adds its IPv4 addresses to Params(0) when no remaining row
            ' already holds that address. The count is rechecked on each step, so an index past
            ' the end is skipped instead of throwing.
            For I5 = MyParams.HostIPCache.Count - 1 To 0 Step -1                 'проверка на HOST
                Try
                    If MyParams.HostIPCache.Count - 1 < I5 Then Continue For
                    If IsNothing(MyParams.HostIPCache(I5).host) Then Continue For
                    If IsNothing(MyParams.HostIPCache(I5).host.AddressList) Then Continue For
                    For tmpI = MyParams.HostIPCache(I5).host.AddressList.Length - 1 To 0 Step -1
                        If IsNothing(MyParams.HostIPCache(I5).host.AddressList(tmpI)) Then Continue For
                        'list LanList IP host
                        'SrcHost    SrcHostUP   SrcHostIP SrcLanList

                        If MyParams.HostIPCache(I5).SrcHost.Length > 1 Then
                            Dim isFindTarget As Boolean = False
                            For Ic = NEW_MT_RI_List_tmp.Count - 1 To 0 Step -1
                                Dim listRow = NEW_MT_RI_List_tmp(Ic)
                                If Not Object.Equals(MyParams.HostIPCache(I5).host.AddressList(tmpI), New System.Net.IPAddress(listRow.address3)) Then Continue For
                                isFindTarget = True
                                Exit For
                            Next

                            If isFindTarget = True Then Continue For

                            ' Only IPv4 addresses are added, and only for cache entries that
                            ' belong to the target list.
                            If MyParams.HostIPCache(I5).host.AddressList(tmpI).AddressFamily <> System.Net.Sockets.AddressFamily.InterNetwork Then Continue For
                            If MyParams.HostIPCache(I5).SrcLanList <> Params(0) Then Continue For

                            Dim SendAddRow As New System.Text.StringBuilder
                            SendAddRow.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                            SendAddRow.Append(ReturnWithLen("=comment=ELDATOR_HOST_" & MyParams.HostIPCache(I5).SrcHostUP))
                            SendAddRow.Append(ReturnWithLen("=list=" & Params(0)))
                            SendAddRow.Append(ReturnWithLen("=address=" & MyParams.HostIPCache(I5).host.AddressList(tmpI).ToString) & vbNullChar)
                            DelayedActions.Add(SendAddRow)
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

            ' Removals are queued after all adds and sets, and in the order they were recorded.
            For Each RemItemID As String In RemoveIDsList
                Try
                    Dim SendAddRow As New System.Text.StringBuilder
                    SendAddRow.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                    SendAddRow.Append(ReturnWithLen("=numbers=" & RemItemID) & vbNullChar)
                    DelayedActions.Add(SendAddRow)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            NEW_MT_RI_List_tmp.Clear()
            NEW_MT_RI_List_tmp = Nothing

            Dim SSEndTime As Single = CSng((Now - STime).TotalSeconds)

            Dim SSS22TR As String = ""

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        ' This runs even after an exception in the main Try, so whatever was queued before the
        ' error is still handed over.
        ProcessDelayed(DelayedActions)
    End Sub

    ''' <summary>
    ''' Searches a list assumed to be in ascending order by jumping halfway toward EndRangePos, then
    ''' scanning a window of 23 slots once the jump stops moving. Recursion stops after 34 calls,
    ''' and an out-of-range StartPos gives False. Every branch returns, so the While body runs at
    ''' most once.
    ''' </summary>
    Public Function FindIn(Arr As List(Of ULong), SearchVal As ULong, StartPos As Integer, PrevStartPos As Integer, EndRangePos As Integer, iter As Integer) As Boolean
        Try
            If iter > 33 Then
                Return False
            End If
            iter += 1

            Dim Val As ULong
            If StartPos >= 0 And StartPos < Arr.Count Then
                Val = Arr(StartPos)
            Else
                Return False
            End If
            While StartPos < Arr.Count

                If SearchVal < Val Then
                    ' When Val is above the target, the step goes down by half the gap, and
                    ' EndRangePos becomes the old StartPos. For example, StartPos 50 with
                    ' EndRangePos 100 gives 50 + (-50)/2 = 25, and the next call has EndRangePos
                    ' 50.
                    Dim newMidItem As Integer = CInt(StartPos + (StartPos - EndRangePos) / 2)
                    If newMidItem >= StartPos Then
                        ' The step can no longer move down, which happens when EndRangePos is not
                        ' above StartPos. The search then ends by scanning StartPos-11 through
                        ' StartPos+11 and skipping indices outside the list.
                        For aA As Integer = StartPos - 11 To StartPos + 11
                            If aA >= 0 And aA < Arr.Count Then
                                If Arr(aA) = SearchVal Then Return True
                            End If
                        Next
                        Return False
                    Else
                        If newMidItem < 0 Then newMidItem = 0
                        EndRangePos = StartPos
                        Return FindIn(Arr, SearchVal, newMidItem, StartPos, EndRangePos, iter)
                    End If
                ElseIf SearchVal = Val Then
                    Return True
                Else
                    'SearchVal > Val
                    Dim newMidItem As Integer = CInt(StartPos + ((EndRangePos - StartPos) / 2))
                    ' A gap of 0 or 1 leaves the midpoint at or below StartPos, so the search
                    ' falls back to the same 23-slot window scan.
                    If newMidItem <= StartPos Then
                        For aA As Integer = StartPos - 11 To StartPos + 11
                            If aA >= 0 And aA < Arr.Count Then
                                If Arr(aA) = SearchVal Then Return True
                            End If
                        Next
                        Return False
                    Else
                        Return FindIn(Arr, SearchVal, newMidItem, StartPos, EndRangePos, iter)
                    End If
                End If
            End While

        Catch ex As Exception
            ' Any exception is logged and ends the search with False.
            ErrorToLog(ex, , True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' These per-instance collections each start empty and live as long as the SyncStates object.
    ''' </summary>
    Dim MyMangleRAW As New List(Of String)
    Friend QueueRAW_Global As New List(Of String)

    Private PPPprofiles As New List(Of String)
    Private UsersOnThisTik As New List(Of User)

    Private AdrS As New List(Of MTRI)


    Private SQ_Middle_Time As Single = 0
End Class
End Namespace
