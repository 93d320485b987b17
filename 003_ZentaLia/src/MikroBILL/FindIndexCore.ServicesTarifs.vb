' Lookup helpers that find billing and settings records by GUID, name, login, address or contract:
' scheduled payments, current services, service definitions, tariffs, DHCP pools and leases, LANs,
' deny entries, cashiers, users, SMS cards and sync groups. Each one walks a list linearly and
' returns the first match it meets. The list is a shared collection (MyParams lists, DHCP_POOL,
' UsersArray) or one the caller passes in. All but one walk from the last element down, so with
' duplicate keys the entry at the highest index wins, and most skip Nothing entries. Any exception
' is logged through ErrorToLog and turns into the not-found result (Nothing, -1 or 0), so a
' failure looks the same as a miss. Only UsersArray is read under a lock; the other lists are read
' directly.
Namespace ZentaLia
Partial Friend Module FindIndexCore
    ''' <summary>
    ''' Walks the user's ScheduledPaying list from the end and returns the entry whose own GUID
    ''' matches. If two entries share a GUID, the one at the higher index is returned.
    ''' </summary>
    Friend Function FindScheduledPayFromGUID(Usr As User, GUID As Long) As User.BillingInfo.ScheduledPayingInfo
        Try
            For I As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                Dim Object1 As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.GUID = GUID Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ' An exception here, for example from Usr or its Billing being Nothing, is logged, and
            ' the function falls through to return Nothing.
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the position within the caller's list rather than the entry, so the result can be
    ''' used to remove or replace that item in the same list. -1 means no match or a logged
    ''' exception.
    ''' </summary>
    Friend Function FindServiceIndexInScheduledPayListFromGUID(ServicesToProcess As List(Of User.BillingInfo.ScheduledPayingInfo), GUID As Long) As Integer
        Try
            For I As Integer = ServicesToProcess.Count - 1 To 0 Step -1
                Dim Obj1 As User.BillingInfo.ScheduledPayingInfo = ServicesToProcess.Item(I)
                If IsNothing(Obj1) Then Continue For
                ' Only entries whose initializer is Service are candidates. A payment with the
                ' same DstGUID but another initializer is passed over.
                If Obj1.SystemPayInitializer <> User.BillingInfo.ScheduledPayingServiceInitializer.Service Then Continue For
                ' The comparison is against DstGUID, the payment's target, not against the entry's
                ' own GUID as in FindScheduledPayFromGUID.
                If Obj1.DstGUID = GUID Then
                    Return I
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Same backward DstGUID scan as FindServiceHandlerFromGUID, but over a caller-supplied list
    ''' and returning the index. There is no initializer filter, so any entry with a matching
    ''' DstGUID counts.
    ''' </summary>
    Friend Function FindServiceHandlerInListFromGUID(ServicesToProcess As List(Of CurServiceInfo), GUID As Long) As Integer
        Try
            For I As Integer = ServicesToProcess.Count - 1 To 0 Step -1
                Dim Obj1 As CurServiceInfo = ServicesToProcess.Item(I)
                If IsNothing(Obj1) Then Continue For
                If Obj1.DstGUID = GUID Then
                    Return I
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Searches the user's CurServices by DstGUID and returns the object itself, highest index
    ''' first. Nothing means not found or a logged exception.
    ''' </summary>
    Friend Function FindServiceHandlerFromGUID(Usr As User, GUID As Long) As CurServiceInfo
        Try
            For I As Integer = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim Obj1 As CurServiceInfo = Usr.Billing.CurServices.Item(I)
                If IsNothing(Obj1) Then Continue For
                If Obj1.DstGUID = GUID Then
                    Return Obj1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the tail of DstGUID's decimal text rather than the whole number, and only among
    ''' services of the requested type.
    ''' </summary>
    Friend Function FindServiceTVHandlerFromGUID(Usr As User, ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo, GUID As Long) As CurServiceInfo
        Try
            For I As Integer = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim Obj1 As CurServiceInfo = Usr.Billing.CurServices.Item(I)
                If IsNothing(Obj1) Then Continue For
                ' Filtering on type first keeps a tail that happens to match in a service of
                ' another type from being returned.
                If Obj1.DstService.ServiceType <> ServiceType Then Continue For
                ' Substring(6) drops the first six digits of DstGUID's decimal form before
                ' comparing with GUID's full text. For example, DstGUID 123456789 gives "789",
                ' which matches GUID 789. A DstGUID with fewer than six digits makes Substring
                ' throw, and the catch then ends the whole search with Nothing.
                If Obj1.DstGUID.ToString.Substring(6) = GUID.ToString Then
                    Return Obj1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the same six-digit rule as FindServiceTVHandlerFromGUID, but to the service
    ''' definitions in MyParams.ClientServices instead of one user's subscribed services.
    ''' </summary>
    Friend Function FindServiceTVFromPacketGUID(ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo, GUID As Long) As Settings.CustomServiceInfo
        Try
            For I As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim Object1 As Settings.CustomServiceInfo = MyParams.ClientServices.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.ServiceType <> ServiceType Then Continue For
                ' As above, a stored GUID shorter than six digits throws and ends the scan with
                ' Nothing rather than being skipped.
                If Object1.GUID.ToString.Substring(6) = GUID.ToString Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the service definition whose GUID equals the argument exactly, highest index first,
    ''' or Nothing.
    ''' </summary>
    Friend Function FindServiceIndexFromGUID(GUID As Long) As Settings.CustomServiceInfo
        Try
            For I As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim Object1 As Settings.CustomServiceInfo = MyParams.ClientServices.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.GUID = GUID Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' The query is uppercased once, so callers may pass any case. It is then compared with each
    ''' definition's NameUP as stored. A Nothing Name throws on ToUpper, is logged, and gives
    ''' Nothing.
    ''' </summary>
    Friend Function FindServiceIndex(Name As String) As Settings.CustomServiceInfo
        Try
            Name = Name.ToUpper
            For I As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim Object1 As Settings.CustomServiceInfo = MyParams.ClientServices.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.NameUP = Name Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Looks up a tariff by name, in MyParams.Tarifs when Tarifs is omitted or in the given list
    ''' otherwise. Archived tariffs are skipped unless AlsoArchive is True.
    ''' </summary>
    Friend Function FindTarifIndex(Name As String, Optional AlsoArchive As Boolean = False, Optional Tarifs As List(Of Settings.TarifInfo) = Nothing) As Settings.TarifInfo
        Try
            ' An empty name returns Nothing at once. A Nothing name throws on Length and is
            ' caught, which also gives Nothing.
            If Name.Length < 1 Then Return Nothing
            Dim NameU As String = Name.ToUpper
            If IsNothing(Tarifs) Then
                For I As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                    Dim Object1 As Settings.TarifInfo = MyParams.Tarifs.Item(I)
                    If IsNothing(Object1) Then Continue For
                    ' Non-archived tariffs always pass this test; archived ones pass only when
                    ' AlsoArchive is set.
                    If Object1.Archive = False Or AlsoArchive Then
                        ' In the global list, a stored name containing slashes also matches the
                        ' query written with underscores. For example, NameUP "HOME/50" matches
                        ' "home_50" as well as "HOME/50".
                        If Object1.NameUP.Replace("/", "_") = NameU Or Object1.NameUP = NameU Then
                            Return Object1
                        End If
                    End If
                Next
            Else
                For I As Integer = Tarifs.Count - 1 To 0 Step -1
                    Dim Object1 As Settings.TarifInfo = Tarifs.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.Archive = False Or AlsoArchive Then
                        ' A caller-supplied list gets only the exact NameUP comparison, without
                        ' the slash-to-underscore form.
                        If Object1.NameUP = NameU Then
                            Return Object1
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the archived tariff with the highest index in MyParams.Tarifs, or Nothing when none
    ''' is archived.
    ''' </summary>
    Friend Function FindArchiveIndex() As Settings.TarifInfo
        Try
            For I As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                Dim Object1 As Settings.TarifInfo = MyParams.Tarifs.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.Archive = True Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' GUIDs below 10000 are rejected without scanning, so such values always yield Nothing here.
    ''' </summary>
    Friend Function FindTarifIndexFromGUID(GUID As Long) As Settings.TarifInfo
        Try
            If GUID < 10000 Then Return Nothing
            For I As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                Dim Object1 As Settings.TarifInfo = MyParams.Tarifs.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.GUID = GUID Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Index form of the lookup above. Its not-found value is 0, the same value as a match at
    ''' position 0, so the result alone does not show which case occurred. GUIDs below 10000 also
    ''' return 0.
    ''' </summary>
    Friend Function FindTarifIndexFromGUID2(GUID As Long) As Integer
        Try
            If GUID < 10000 Then Return 0
            For I As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                Dim Object1 As Settings.TarifInfo = MyParams.Tarifs.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.GUID = GUID Then
                    Return I
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 0
    End Function


    ''' <summary>
    ''' Overload that searches the given list. Unlike the others it walks forward, so the first
    ''' matching tariff wins, and it applies no 10000 threshold.
    ''' </summary>
    Friend Function FindTarifIndexFromGUID(GUID As Long, Tarifs As List(Of Settings.TarifInfo)) As Settings.TarifInfo
        Try
            For I As Integer = 0 To Tarifs.Count - 1
                ' There is no Nothing check here. A Nothing element throws, and the catch returns
                ' Nothing for the whole search.
                If Tarifs.Item(I).GUID = GUID Then
                    Return Tarifs.Item(I)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the pool definition from MyParams.DHCPPools with this GUID. The element returned is
    ''' the one already held in Object1.
    ''' </summary>
    Friend Function FindPoolIndexFromGUID(GUID As Long) As DHCPpool
        Try
            For I As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
                Dim Object1 As DHCPpool = MyParams.DHCPPools.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.GUID = GUID Then
                    Return MyParams.DHCPPools.Item(I)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Converts a dotted IP string with ConvertIPtoINT, then returns the position in DHCP_POOL of
    ''' the entry with that integer address, or -1.
    ''' </summary>
    Friend Function FindPoolIndex(IP As String) As Integer
        Try
            If IP.Length < 7 Then Return -1
            Dim IP_INT As Integer = ConvertIPtoINT(IP)
            For I As Integer = DHCP_POOL.Count - 1 To 0 Step -1
                Dim Object1 As DHCP = DHCP_POOL.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.IP_INT = IP_INT Then
                    Return I
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Both the address and the owning pool's GUID must match, so the same address held in two
    ''' pools resolves to the entry of the requested pool.
    ''' </summary>
    Friend Function FindPoolIndex2(IP_INT As Integer, PoolGUID As Long) As DHCP
        Try
            For I As Integer = DHCP_POOL.Count - 1 To 0 Step -1
                Dim Object1 As DHCP = DHCP_POOL.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.PoolGUID <> PoolGUID Then Continue For
                If Object1.IP_INT = IP_INT Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Address-only overload that returns the entry object. It has no Nothing check, so a Nothing
    ''' entry throws and ends the search with Nothing.
    ''' </summary>
    Friend Function FindPoolIndex2(IP_INT As Integer) As DHCP
        Try
            For I As Integer = DHCP_POOL.Count - 1 To 0 Step -1
                If DHCP_POOL.Item(I).IP_INT = IP_INT Then
                    Return DHCP_POOL.Item(I)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same search as the string overload, but it takes an already converted address, skips Nothing
    ''' entries and returns the entry rather than its position.
    ''' </summary>
    Friend Function FindPoolIndex(IP_INT As Integer) As DHCP
        Try
            For I As Integer = DHCP_POOL.Count - 1 To 0 Step -1
                Dim Object1 As DHCP = DHCP_POOL.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.IP_INT = IP_INT Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Uppercases the query, compares it with each pool definition's NameUP, and returns the
    ''' position in MyParams.DHCPPools, or -1.
    ''' </summary>
    Friend Function FindPoolIndexFromName(Name As String) As Integer
        Try
            Name = Name.ToUpper
            For I As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
                Dim Object1 As DHCPpool = MyParams.DHCPPools.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.NameUP = Name Then
                    Return I
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function


    ''' <summary>
    ''' LansList may be Nothing. That case is tested first and returns -1 without reaching the
    ''' catch.
    ''' </summary>
    Friend Function FindLanIndex(ByVal Name As String) As Integer
        Try
            If IsNothing(MyParams.LansList) = False Then
                Name = Name.ToUpper
                For I As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                    Dim Object1 As Settings.LanListInfo = MyParams.LansList.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.NameUP = Name Then
                        Return I
                    End If
                Next
                Return -1
            Else
                Return -1
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Same name match as FindLanIndex but returns the LanListInfo object, with Nothing for a
    ''' missing list or no match.
    ''' </summary>
    Friend Function FindLanIndex2(ByVal Name As String) As Settings.LanListInfo
        Try
            If IsNothing(MyParams.LansList) = False Then
                Name = Name.ToUpper
                For I As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                    Dim Object1 As Settings.LanListInfo = MyParams.LansList.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.NameUP = Name Then
                        Return Object1
                    End If
                Next
                Return Nothing
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' GUID match over LansList returning the position, with -1 for a missing list or no match.
    ''' </summary>
    Friend Function FindLanIndexFromGUID(ByVal GUID As Long) As Integer
        Try
            If IsNothing(MyParams.LansList) = False Then
                For I As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                    Dim Object1 As Settings.LanListInfo = MyParams.LansList.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.GUID = GUID Then
                        Return I
                    End If
                Next
                Return -1
            Else
                Return -1
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' GUID match over LansList returning the LanListInfo object itself.
    ''' </summary>
    Friend Function FindLanIndexFromGUID2(ByVal GUID As Long) As Settings.LanListInfo
        Try
            If IsNothing(MyParams.LansList) = False Then
                For I As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                    Dim Object1 As Settings.LanListInfo = MyParams.LansList.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.GUID = GUID Then
                        Return Object1
                    End If
                Next
                Return Nothing
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Unlike the other name lookups, this one uppercases each entry's Name at compare time instead
    ''' of using a stored NameUP. A Nothing Name on any entry therefore throws and ends the search
    ''' with -1.
    ''' </summary>
    Friend Function FindDenyIndex(ByVal Name As String) As Integer
        Try
            If IsNothing(MyParams.DenyList) = False Then
                Name = Name.ToUpper
                For I As Integer = MyParams.DenyList.Count - 1 To 0 Step -1
                    Dim Object1 As Settings.DenyListInfo = MyParams.DenyList.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.Name.ToUpper = Name Then
                        Return I
                    End If
                Next
                Return -1
            Else
                Return -1
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' The login comparison is exact and case-sensitive, with no uppercasing on either side.
    ''' </summary>
    Friend Function FindCashierIndexFromLogin(ByVal Login As String) As Settings.CashierInfo
        Try
            For I As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                Dim Object1 As Settings.CashierInfo = MyParams.CashiersList.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.CashierLogin = Login Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the argument with CashierLogin, exactly as FindCashierIndexFromLogin does, so both
    ''' functions return the same cashier for the same string.
    ''' </summary>
    Friend Function FindCashierIndexFromName(ByVal Name As String) As Settings.CashierInfo
        Try
            For I As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                Dim Object1 As Settings.CashierInfo = MyParams.CashiersList.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.CashierLogin = Name Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' GUID match over CashiersList, highest index first, or Nothing.
    ''' </summary>
    Friend Function FindCashierIndexFromGUID(ByVal GUID As Long) As Settings.CashierInfo
        Try
            For I As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                Dim Object1 As Settings.CashierInfo = MyParams.CashiersList.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.GUID = GUID Then
                    Return Object1
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the user whose full contract string, MyContractPreffix followed by
    ''' PersonalInfo.Contract, equals the argument.
    ''' </summary>
    Friend Function FindContractIndex2(ByVal Contract As String) As User
        Try
            Dim ReadList As New List(Of User)
            ' The users are copied into a local list while UsersArray is locked. The scan then
            ' runs after the lock is released, so other threads wait only for the copy.
            SyncLock UsersArray
                ReadList.AddRange(UsersArray)
            End SyncLock
            For I As Integer = ReadList.Count - 1 To 0 Step -1
                Dim Object1 As User = ReadList.Item(I)
                If IsNothing(Object1) Then Continue For
                ' Concatenation is followed by an exact, case-sensitive comparison. For example,
                ' prefix "AB" with contract "123" matches "AB123" only.
                If Object1.Billing.MyContractPreffix & Object1.PersonalInfo.Contract = Contract Then
                    Return Object1
                End If
            Next
            ReadList.Clear()
            ReadList = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' GUID search over MyParams.SMSCards. A Nothing card list returns Nothing without an
    ''' exception.
    ''' </summary>
    Friend Function FindSMSCardIndex2(ByVal GUID As Long) As SMSCardsInfo
        Try
            If IsNothing(MyParams.SMSCards) = False Then
                For I As Integer = MyParams.SMSCards.Count - 1 To 0 Step -1
                    Dim Object1 As SMSCardsInfo = MyParams.SMSCards.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.GUID = GUID Then
                        Return Object1
                    End If
                Next
                Return Nothing
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Performs the same GUID search as FindSMSCardIndex2 and returns the same card for the same
    ''' GUID.
    ''' </summary>
    Friend Function FindSMSCardIndexFromGUID(ByVal GUID As Long) As SMSCardsInfo
        Try
            If IsNothing(MyParams.SMSCards) = False Then
                For I As Integer = MyParams.SMSCards.Count - 1 To 0 Step -1
                    Dim Object1 As SMSCardsInfo = MyParams.SMSCards.Item(I)
                    If IsNothing(Object1) Then Continue For
                    If Object1.GUID = GUID Then
                        Return Object1
                    End If
                Next
                Return Nothing
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive search of the group names in GroupsToSync, returning the position or -1. A
    ''' Nothing GroupName or a Nothing entry throws on ToUpper and ends the search with -1.
    ''' </summary>
    Public Function FindTISyncGroupIndex(GroupName As String) As Integer
        Try
            FindTISyncGroupIndex = -1
            GroupName = GroupName.ToUpper
            If IsNothing(MyParams.TIConnectionInfo.GroupsToSync) = False Then
                For I As Integer = MyParams.TIConnectionInfo.GroupsToSync.Count - 1 To 0 Step -1
                    If MyParams.TIConnectionInfo.GroupsToSync.Item(I).ToUpper = GroupName Then
                        Return I
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Chooses an SMS card index. A card flagged IsDefault is preferred; otherwise an Active card
    ''' is taken, each pass scanning from the end.
    ''' </summary>
    Public Function GetFirstAliveCard(Optional ByVal Queit As Boolean = True) As Integer
        ' Preset result for when neither pass finds a card: 0 when there are cards, -1 when the
        ' list is empty. It is evaluated outside the Try, so an exception thrown here reaches the
        ' caller.
        GetFirstAliveCard = If(MyParams.SMSCards.Count > 0, 0, -1)
        Try
            For I As Integer = MyParams.SMSCards.Count - 1 To 0 Step -1
                Dim Object1 As SMSCardsInfo = MyParams.SMSCards.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.IsDefault = True Then
                    Return I
                End If
            Next
            ' This pass runs only when no card is marked default. For example, with three cards,
            ' none default, and cards 1 and 2 active, it returns 2. With none active either, the
            ' preset 0 is returned.
            For I As Integer = MyParams.SMSCards.Count - 1 To 0 Step -1
                Dim Object1 As SMSCardsInfo = MyParams.SMSCards.Item(I)
                If IsNothing(Object1) Then Continue For
                If Object1.Active = True Then
                    Return I
                End If
            Next
        Catch ex As Exception
            ' After a logged exception, the function returns the preset value.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Function

End Module
End Namespace
