' Keeps, for one IP/MAC entry, the record IDs it owns on each connection, stored as lists of
' entries keyed by a connection number (TikName). Dispose passes each connection's GUID as that
' key. Each Set method updates the newest entry with the same key, or appends a new one. Each Get
' method returns that entry's ID, or an empty string when there is none. Dispose walks the
' connection objects and queues a Remove or Disable delayed action for every record kind whose
' getter returns a non-empty ID. It can then release the entry's DHCP pool slot. The GUID property
' keeps stored values at 10000 or more, which is the same split Dispose uses to tell "one
' connection" from "all connections".
Namespace ZentaLia
Partial Class Settings
    Partial Class IP_MAC_Info

        ''' <summary>
        ''' Upsert keyed by TikName. The list is scanned from its end, and the first non-null entry
        ''' with the same TikName gets the new ID, then the method returns. So repeated calls for
        ''' one connection keep a single entry. Only when nothing matches is a new IDsAndTiks4
        ''' appended. Example: with entries (5, "A") and (7, "B"), calling ("C", 5) changes the
        ''' first entry to (5, "C"). Calling ("D", 9) appends (9, "D").
        ''' </summary>
        Friend Sub SetGroupUsersAdrListID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                ' Scanning backwards means that, if duplicates were ever added, the most recently
                ' appended one is the entry that gets updated or read.
                For i = GroupUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = GroupUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then GroupUsersAdrListIDs.Add(mID)
            Catch ex As Exception
                ' Exceptions are logged and swallowed, so the caller cannot tell that the ID was
                ' not stored.
                ErrorToLog(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Same upsert as SetGroupUsersAdrListID, applied to OffUsersAdrListIDs.
        ''' GetOffUsersAdrListID reads it back, and Dispose calls that getter.
        ''' </summary>
        Friend Sub SetOffUsersAdrListID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = OffUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = OffUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then OffUsersAdrListIDs.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the ID of the newest non-null entry whose TikName matches. It returns an empty
        ''' string when the list is empty, when nothing matches, or when an exception is logged.
        ''' Dispose treats a zero-length result as "no record on this connection". A stored empty ID
        ''' therefore counts the same as a missing entry.
        ''' </summary>
        Friend Function GetOffUsersAdrListID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = OffUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = OffUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then Return list.ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return ""
        End Function


        ''' <summary>
        ''' Upsert by TikName on OnUsersAdrListIDs, using the same search-then-append steps as the
        ''' other Set methods.
        ''' </summary>
        Friend Sub SetOnUsersAdrListID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = OnUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = OnUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then OnUsersAdrListIDs.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Lookup on OnUsersAdrListIDs. Example: entries (3, "X") then (3, "Y") give "Y", because
        ''' the scan starts at the end. A TikName of 4 gives "".
        ''' </summary>
        Friend Function GetOnUsersAdrListID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = OnUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = OnUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then Return list.ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Upsert by TikName on WhiteUsersAdrListIDs. Only the matched entry's ID changes; its key
        ''' stays the same.
        ''' </summary>
        Friend Sub SetWhiteUsersAdrListID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = WhiteUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = WhiteUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then WhiteUsersAdrListIDs.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Lookup on WhiteUsersAdrListIDs, returning "" on no match or on error, as the other
        ''' getters do.
        ''' </summary>
        Friend Function GetWhiteUsersAdrListID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = WhiteUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = WhiteUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then Return list.ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Upsert by TikName on AllUsersAdrListIDs.
        ''' </summary>
        Friend Sub SetAllUsersAdrListID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = AllUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = AllUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then AllUsersAdrListIDs.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Lookup on AllUsersAdrListIDs. Dispose queues the AllUsrAdrListID removal only when this
        ''' returns a non-empty string.
        ''' </summary>
        Friend Function GetAllUsersAdrListID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = AllUsersAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = AllUsersAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then Return list.ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Upsert by TikName on ACLUserIndexAndID, following the same pattern as the address-list
        ''' setters.
        ''' </summary>
        Friend Sub SetACLUserID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = ACLUserIndexAndID.Count - 1 To 0 Step -1
                    Dim list = ACLUserIndexAndID(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then ACLUserIndexAndID.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Lookup on ACLUserIndexAndID. Unlike most getters here, its error path calls ErrorToLog
        ''' with a third argument of True.
        ''' </summary>
        Friend Function GetACLUserID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = ACLUserIndexAndID.Count - 1 To 0 Step -1
                    Dim list = ACLUserIndexAndID(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then Return list.ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Upsert by TikName on UserManagerIndexAndID. It indexes the list directly on each access
        ''' instead of through a local, but the match and append rules are the same.
        ''' </summary>
        Friend Sub SetUserManagerID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = UserManagerIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(UserManagerIndexAndID(i)) = False Then
                        If UserManagerIndexAndID(i).TikName = TikName Then
                            UserManagerIndexAndID(i).ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then UserManagerIndexAndID.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex,, True)
            End Try
        End Sub

        ''' <summary>
        ''' Lookup on UserManagerIndexAndID. Dispose uses it to decide whether to queue the
        ''' UserManager removal.
        ''' </summary>
        Friend Function GetUserManagerID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = UserManagerIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(UserManagerIndexAndID(i)) = False Then
                        If UserManagerIndexAndID(i).TikName = TikName Then Return UserManagerIndexAndID(i).ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex,, True)
            End Try

            Return ""
        End Function


        ''' <summary>
        ''' Upsert by TikName on PPPActiveID. A matching non-null entry gets the new ID and the
        ''' method returns; otherwise a new entry is appended after the scan.
        ''' </summary>
        Friend Sub SetPPPActiveID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = PPPActiveID.Count - 1 To 0 Step -1
                    Dim list = PPPActiveID(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    Else
                        Dim val As New Core_Base.IDsAndTiks4("", TikName)
                        If IsNothing(val) = False Then list = val
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then PPPActiveID.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Lookup on PPPActiveID. It skips null slots and returns "" when no entry matches.
        ''' </summary>
        Friend Function GetPPPActiveID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = PPPActiveID.Count - 1 To 0 Step -1
                    Dim list = PPPActiveID(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then Return list.ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return ""
        End Function


        ''' <summary>
        ''' Upsert by TikName on PPPUserID. GetPPPUsersID reads this list, and its result decides
        ''' whether Dispose queues the PPP secret action.
        ''' </summary>
        Friend Sub SetPPPUsersID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = PPPUserID.Count - 1 To 0 Step -1
                    Dim list = PPPUserID(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            list.ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim mID As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(mID) = False Then PPPUserID.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Lookup on PPPUserID, newest matching entry first.
        ''' </summary>
        Friend Function GetPPPUsersID(ByVal TikName As Long) As String
            Try
                Dim i As Short
                For i = PPPUserID.Count - 1 To 0 Step -1
                    Dim list = PPPUserID(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then Return list.ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Clears the newest entry that matches both TikName and ID by setting its ID to "",
        ''' instead of deleting it. The entry keeps its service key, so a later
        ''' SetServicesAdrListIDs for the same pair reuses it. Meanwhile GetServicesAdrListIDs
        ''' returns "" for it, which Dispose treats as nothing to remove. Exit For stops after the
        ''' first match.
        ''' </summary>
        Friend Sub RemoveServiceAdrListID(ByVal ID As String, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = ServicesAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = ServicesAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            If list.ID = ID Then
                                list.ID = ""
                                Exit For
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Service address-list IDs are keyed by the pair (TikName, ServiceGUID), not by TikName
        ''' alone. Example: entries (5, svc 100, "A") and (5, svc 200, "B") give "B" for (5, 200).
        ''' They give "" for (6, 100).
        ''' </summary>
        Friend Function GetServicesAdrListIDs(ByVal TikName As Long, ByVal SVC_GUID As Long) As String
            Try
                Dim i As Short
                For i = ServicesAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = ServicesAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            If list.ServiceGUID = SVC_GUID Then Return list.ID
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Return ""
        End Function

        ''' <summary>
        ''' Upsert on the pair (TikName, SVC_GUID). The parameter order here is (ID, SVC_GUID,
        ''' TikName), but the IDsAndTiks3 constructor below takes (ID, TikName, SVC_GUID). Callers
        ''' and edits must keep the two orders apart.
        ''' </summary>
        Friend Sub SetServicesAdrListIDs(ByVal ID As String, ByVal SVC_GUID As Long, ByVal TikName As Long)
            Try
                Dim i As Short
                For i = ServicesAdrListIDs.Count - 1 To 0 Step -1
                    Dim list = ServicesAdrListIDs(i)
                    If IsNothing(list) = False Then
                        If list.TikName = TikName Then
                            If list.ServiceGUID = SVC_GUID Then
                                list.ID = ID
                                Exit Sub
                            End If
                        End If
                    End If
                Next

                Dim mID As New IDsAndTiks3(ID, TikName, SVC_GUID)
                If IsNothing(mID) = False Then ServicesAdrListIDs.Add(mID)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Queues clean-up actions for this entry's records on one or all connections. A
        ''' ConnectionGUID of 9999 or less, including the default 0, means every connection; a
        ''' larger value limits the work to the connection with that GUID. WithPPP and
        ''' WithSimpleQueues choose Remove over Disable for the PPP secret and the speed-limit
        ''' record. FreeIP controls whether the DHCP pool slot for _IP is marked free afterwards.
        ''' </summary>
        Public Sub Dispose(Optional ConnectionGUID As Long = 0, Optional WithPPP As Boolean = False, Optional WithSimpleQueues As Boolean = False, Optional FreeIP As Boolean = True)
            Try
                ' Set once any connection object with a non-null MyConnection passes the GUID
                ' filter, whether or not any action was queued for it. This flag, together with
                ' FreeIP, decides whether the pool slot is released.
                Dim nIndecsExists As Boolean = False
                For iM As Short = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim Mo = MyParams.MTikObjects(iM)
                    Dim tmp = Mo.MyConnection
                    If IsNothing(tmp) = False Then

                        ' Example: ConnectionGUID 0 fails the > 9999 test, so no connection is
                        ' skipped. With ConnectionGUID 12345, only the connection whose GUID is
                        ' 12345 continues and all others are skipped.
                        If ConnectionGUID > 9999 Then If tmp.GUID <> ConnectionGUID Then Continue For

                        Dim TmpID As String = ""

                        ' Each lookup passes the connection's GUID as the TikName key, so the Set
                        ' methods must have been called with that same GUID. The returned ID only
                        ' decides whether an action is queued; the action receives Me and a record
                        ' kind, not TmpID.
                        TmpID = GetARPrecordID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetInterfaceRecordID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.InterfaceIP, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetDHCPrecordID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetAllUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetWhiteUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetOnUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetOffUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetCreditUsersTariffAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetDelayedPayAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If


                        TmpID = GetGroupUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetLanBallanceID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If


                        ' Checks every current billing service for an address-list entry keyed by
                        ' (connection GUID, service DstGUID). The queued action also carries
                        ' DstService, so each service found gets its own removal.
                        For iSvc = Parent.Billing.CurServices.Count - 1 To 0 Step -1

                            TmpID = GetServicesAdrListIDs(tmp.GUID, Parent.Billing.CurServices(iSvc).DstGUID)
                            If TmpID.Length > 0 Then
                                Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.ServiceAdrList, Parent.Billing.CurServices(iSvc).DstService, Core_Base.DelayedAction2.ActionType.Remove)
                                AddToActionStack(tmp1, Mo)
                            End If

                        Next

                        TmpID = GetTarifOffUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetTarifUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetTurboUsersAdrListID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        ' The hotspot user ID, like the speed-limit ID below, is read from
                        ' Parent.ActiveState rather than from this class's own lists.
                        TmpID = Parent.ActiveState.GetHotSpotUserID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.HotSpotID, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetUserManagerID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.UserManager, Nothing, Core_Base.DelayedAction2.ActionType.Remove)
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = GetPPPUsersID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            ' A PPP secret is removed only when WithPPP is True. With the default
                            ' False, it is queued for Disable instead, so the secret is kept.
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.PPPsecretID, Nothing, If(WithPPP, Core_Base.DelayedAction2.ActionType.Remove, Core_Base.DelayedAction2.ActionType.Disable))
                            AddToActionStack(tmp1, Mo)
                        End If

                        TmpID = Parent.ActiveState.GetSPDLimID(tmp.GUID)
                        If TmpID.Length > 0 Then
                            ' The speed-limit record follows the same rule under WithSimpleQueues:
                            ' Remove when True, Disable by default.
                            Dim tmp1 As New Core_Base.DelayedAction2(Nothing, Me, Core_Base.DelayedAction2.DelayedActionID.SpdLimID, Nothing, If(WithSimpleQueues, Core_Base.DelayedAction2.ActionType.Remove, Core_Base.DelayedAction2.ActionType.Disable))
                            AddToActionStack(tmp1, Mo)
                        End If
                        nIndecsExists = True
                    End If
                Next
                ' Both conditions are evaluated. FindPoolIndex returns -1 when _IP is not in the
                ' pool, in which case nothing is changed. Otherwise the pool slot's Status is set
                ' to False.
                If nIndecsExists = True And FreeIP = True Then
                    Dim ix = FindIndexCore.FindPoolIndex(_IP)
                    If ix > -1 Then DHCP_POOL(ix).Status = False
                End If
            Catch ex As Exception
                ' An exception here stops the loop partway through. Actions already queued stay
                ' queued, and the pool slot is not released.
                ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Backs the connection key compared in Dispose.
        ''' </summary>
        Friend Property GUID() As Long
            Get
                Return _GUID
            End Get
            Set(ByVal value As Long)
                ' Any value below 10000, including 0 and negatives, is replaced by a number built
                ' from 14 random digits. Values of 10000 or more are stored unchanged. Example:
                ' setting 42 stores a random value, while setting 123456 stores 123456. Dispose's
                ' > 9999 test relies on this same boundary.
                If value < 10000 Then
                    _GUID = GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                Else
                    _GUID = value
                End If
            End Set
        End Property

    End Class
End Class
End Namespace
