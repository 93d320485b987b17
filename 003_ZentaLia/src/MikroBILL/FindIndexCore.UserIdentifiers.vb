' Lookup helpers that find an entry in shared lists by GUID, name, address, contract, phone,
' e-mail or MAC. The lists are the collections held in MyParams, plus UsersArray and RemovedUsers.
' Most helpers scan from the last element to the first, so when several entries match, the one
' with the highest index wins. Each helper catches its own exceptions and passes them to
' ErrorToLog, then returns Nothing or -1, the same "not found" value a failed search gives. Many
' user lookups copy UsersArray under SyncLock on that list and then scan the copy without holding
' the lock. Any index they return is a position in that snapshot, which matches UsersArray only
' while the list is unchanged.
Namespace ZentaLia
Partial Module FindIndexCore


    Public Function FindDenyIndex2(GUID As Long) As Settings.DenyListInfo
        Try
            ' Scanning backwards means that when two deny entries share a GUID, the later one is
            ' returned.
            For I = MyParams.DenyList.Count - 1 To 0 Step -1
                If MyParams.DenyList(I).GUID = GUID Then Return MyParams.DenyList(I)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same search as FindDenyIndex2, but it returns the position in DenyList, or -1 when nothing
    ''' matches or the scan throws.
    ''' </summary>
    Public Function FindDenyIndex(GUID As Long) As Integer
        Try
            For I = MyParams.DenyList.Count - 1 To 0 Step -1
                If MyParams.DenyList(I).GUID = GUID Then Return I
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function
    Public Function FindNetworkActivityMasterFromGUID(GUID As Long) As Settings.NetActivityMasterInfo
        Try
            For Cnt = MyParams.NetActivityMasters.Count - 1 To 0 Step -1
                Dim Obj = MyParams.NetActivityMasters(Cnt)
                ' Entries that are Nothing are skipped instead of throwing, so one empty slot does
                ' not end the search.
                If IsNothing(Obj) = False Then If Obj.GUID = GUID Then Return Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    Friend Function FindUserFromMasterGUID(GUID As Long) As User
        Try
            For Count = UsersArray.Count - 1 To 0 Step -1
                Dim Obj = UsersArray(Count)
                ' Entries are not checked for Nothing here, so an exception from any entry ends
                ' the whole search through the Catch with Nothing.
                If Obj.Billing.MasterGUID = GUID Then Return Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Public Function FindMasterFromGUID(GUID As Long) As Settings.MasterInfo
        Try
            For Count = MyParams.TicketsMasters.Count - 1 To 0 Step -1
                Dim Obj = MyParams.TicketsMasters(Count)
                If IsNothing(Obj) = False Then If Obj.GUID = GUID Then Return Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    Public Function FindMasterIndex2(FIO As String) As Settings.MasterInfo
        Try
            ' Only the argument is upper-cased, while the stored name is both trimmed and
            ' upper-cased, so an argument such as "ABC " with a trailing space never equals a
            ' stored "ABC".
            FIO = FIO.ToUpper
            For I = MyParams.TicketsMasters.Count - 1 To 0 Step -1
                If FIO = MyParams.TicketsMasters(I).FIO_UP.Trim.ToUpper Then Return MyParams.TicketsMasters(I)
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    Public Function FindHostIndInLanList(DstLanList As Settings.LanListInfo, host As String) As Integer
        Try
            host = host.ToUpper
            ' The result is an index into DstLanList.IpRanges, and only ranges flagged IsHost can
            ' match; the comparison is case-insensitive through OrigStringUP.
            For I = DstLanList.IpRanges.Count - 1 To 0 Step -1
                If DstLanList.IpRanges(I).IsHost Then
                    If DstLanList.IpRanges(I).OrigStringUP = host Then Return I
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function
    Public Function FindTikIndex(SrvIp As String, SrvPort As Integer, Optional AutoZero As Boolean = True) As Integer
        Try
            If SrvPort < 0 Then
                Dim TmpEx = SrvIp.Split(":"c)
                If TmpEx.Length > 1 Then
                    If IsNumeric(TmpEx(1)) Then
                        SrvIp = TmpEx(0)
                        SrvPort = CInt(TmpEx(1))
                    Else
                        SrvPort = 8728
                    End If
                Else
                    SrvPort = 8728
                End If
            End If
            SrvIp = SrvIp.ToUpper
            ' A positive port needs an exact match on both address and port; the address is
            ' compared upper-case against IP_UP.
            If SrvPort > 0 Then
                For Count = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    If MyParams.ConnectParams(Count).IP_UP = SrvIp And MyParams.ConnectParams(Count).Port = SrvPort Then Return Count
                Next
            Else
                For Count = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    Dim TestStr = MyParams.ConnectParams(Count).IP_UP
                    If MyParams.ConnectParams(Count).Port <> 8728 Or SrvPort = -1 Then TestStr &= ":" & MyParams.ConnectParams(Count).Port
                    If TestStr = SrvIp Then Return Count
                Next
            End If
            ' With AutoZero set, a failed search still returns 0, the first connection, whenever
            ' the list is not empty; -1 comes back only for an empty list, AutoZero False, or an
            ' exception.
            If MyParams.ConnectParams.Count > 0 Then
                If AutoZero Then Return 0
            End If
            Return -1
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return -1
    End Function
    Public Function FindTikIndexFromGUID(GUID As Long) As Integer
        Try
            For Count = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If MyParams.ConnectParams(Count).GUID = GUID Then Return Count
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' Same scan as FindTikIndexFromGUID, but it returns the Connection object itself, or Nothing.
    ''' </summary>
    Public Function FindTikIndexFromGUID2(GUID As Long) As Settings.Connection
        Try
            For Count = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If MyParams.ConnectParams(Count).GUID = GUID Then Return MyParams.ConnectParams(Count)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Public Function FindTikIndexFromGUID3(GUID As Long) As MikroTikObjects
        Try
            For Count = MyParams.MTikObjects.Count - 1 To 0 Step -1
                ' The match is made against MTik.ParentGUID, not a GUID of the MikroTikObjects
                ' entry itself.
                If MyParams.MTikObjects(Count).MTik.ParentGUID = GUID Then Return MyParams.MTikObjects(Count)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindBallancedInterfaceIndex(MyConnection As Settings.Connection, InterfaceName As String) As Integer
        Try
            ' An empty name returns -1 at once, and a Nothing name throws here and also ends in -1
            ' through the Catch.
            If InterfaceName.Length = 0 Then Return -1
            InterfaceName = InterfaceName
            Dim Iter As Integer = 0
            If MyConnection.UseOutBalance Then
                ' Iter counts every entry in InterfaceBallance, including those that are not WAN
                ' or not visible, so the result is the position in the full list. For example,
                ' [LAN, WAN1] searched for "WAN1" returns 1. The result is also -1 whenever
                ' UseOutBalance is off. Names are compared with case intact, unlike
                ' FindInterfaceFromName.
                For Each Tmp In MyConnection.InterfaceBallance
                    If Tmp.IsWAN And Tmp.IsVisible Then
                        If IsNothing(InterfaceName) = False Then
                            If Tmp.InterfaceName = InterfaceName Then Return Iter
                        End If
                    End If
                    Iter += 1
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function
    Friend Function FindBallancedInterfaceIndex2(InterfaceName As String) As InterfaceBallanceInfo
        Try
            If InterfaceName.Length = 0 Then Return Nothing
            InterfaceName = InterfaceName.ToUpper
            ' Searches every connection, last connection first and each connection's interfaces
            ' first to last, and returns the first interface whose upper-cased name matches.
            For Cnt = MyParams.ConnectParams.Count - 1 To 0 Step -1
                Dim Obj = MyParams.ConnectParams(Cnt)
                If IsNothing(Obj) = False Then
                    For Each Tmp In Obj.InterfaceBallance
                        If Tmp.InterfaceNameUP = InterfaceName Then Return Tmp
                    Next
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function

    Friend Function FindBallancedInterfaceIndexFromGUID2(GUID As Long) As InterfaceBallanceInfo
        Try
            ' Same two-level walk as FindBallancedInterfaceIndex2, but it matches on the interface
            ' GUID instead of the name.
            For Cnt = MyParams.ConnectParams.Count - 1 To 0 Step -1
                Dim Obj = MyParams.ConnectParams(Cnt)
                If IsNothing(Obj) = False Then
                    For Each Tmp In Obj.InterfaceBallance
                        If Tmp.GUID = GUID Then Return Tmp
                    Next
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    Friend Function FindInterfaceFromGUID(MyConnection As Settings.Connection, InterfaceGUID As Long) As InterfaceBallanceInfo
        Try
            ' Only the given connection is searched, front to back, so the first interface with
            ' that GUID wins.
            For Each Obj In MyConnection.InterfaceBallance
                If Obj.GUID = InterfaceGUID Then Return Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindInterfaceFromName(MyConnection As Settings.Connection, InterfaceName As String) As InterfaceBallanceInfo
        Try
            ' The comparison is case-insensitive because both sides are upper-case.
            InterfaceName = InterfaceName.ToUpper
            For Each Obj In MyConnection.InterfaceBallance
                If Obj.InterfaceNameUP = InterfaceName Then Return Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindUSRIndexFromContract(Contract As String) As User
        Try
            Contract = Contract.ToUpper
            Dim UsersCopy As New List(Of User)
            ' The lock is held only while copying, so the scans below run without blocking writers
            ' to UsersArray.
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            ' A non-numeric contract is compared as text with the stored _Contract, ignoring case.
            ' Master accounts are skipped in both branches.
            If IsNumeric(Contract) = False Then
                For I = UsersCopy.Count - 1 To 0 Step -1
                    Dim Obj = UsersCopy(I)
                    If IsNothing(Obj) = False Then If Obj.Billing.IsMaster = False Then If Obj.PersonalInfo._Contract.ToUpper = Contract Then Return Obj
                Next
            Else
                ' A numeric contract is compared as a number against ContractWithoutPreffix, so
                ' leading zeros do not matter: "0042" gives 42 and matches a stored "42". A value
                ' too large for Long throws and ends with Nothing.
                Dim ConLong As Long = CLng(Contract)
                For I = UsersCopy.Count - 1 To 0 Step -1
                    Dim Obj = UsersCopy(I)
                    If IsNothing(Obj) = False Then
                        If Obj.Billing.IsMaster = False Then
                            Dim ConStr = Obj.PersonalInfo.ContractWithoutPreffix
                            If IsNumeric(ConStr) Then
                                If CLng(ConStr) = ConLong Then Return Obj
                            End If
                        End If
                    End If
                Next
            End If
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindUSRIndexFromContractI(Contract As Long) As User
        Try
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For I = UsersCopy.Count - 1 To 0 Step -1
                Dim Obj = UsersCopy(I)
                ' Compares the stored ContractNumber directly, without the text or prefix handling
                ' of FindUSRIndexFromContract, and skips master accounts.
                If IsNothing(Obj) = False Then If Obj.Billing.IsMaster = False Then If Obj.PersonalInfo.ContractNumber = Contract Then Return Obj
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindUSRindexFromTel(Tel As String) As User
        ' Surrounding spaces and '+' signs are removed from both sides, so " +123 " matches a
        ' stored "123". This line runs outside the Try, so a Nothing Tel throws to the caller.
        Tel = Tel.Trim.Trim("+"c)
        Try
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For I = UsersCopy.Count - 1 To 0 Step -1
                Dim Obj = UsersCopy(I)
                If IsNothing(Obj) = False Then If Obj.PersonalInfo.MobileTel.Trim.Trim("+"c) = Tel Then Return Obj
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ' Unlike the other lookups, a failure here is not logged and simply returns Nothing.
            Return Nothing
        End Try
        Return Nothing
    End Function
    Friend Function FindUSRindexFromTel2(Tel As String) As Integer
        Try
            Tel = Tel.Trim
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For I = UsersCopy.Count - 1 To 0 Step -1
                ' Only whitespace is trimmed, and entries are not checked for Nothing. The
                ' returned index is a position in the snapshot.
                If UsersCopy(I).PersonalInfo.HomeTel.Trim = Tel Then Return I
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function
    Friend Function FindUSRindexFromEmail(Email As String) As User
        Try
            Email = Email.Trim.ToLower
            ' An empty or blank e-mail returns Nothing before any copy is made, so blank stored
            ' addresses are never matched.
            If Email.Length = 0 Then Return Nothing
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For I = UsersCopy.Count - 1 To 0 Step -1
                Dim Obj = UsersCopy(I)
                If IsNothing(Obj) = False Then If Obj.PersonalInfo.Mail.Trim.ToLower = Email Then Return Obj
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindUSRindexFromICQ(ICQ As String) As Integer
        Try
            ICQ = ICQ.Trim.ToUpper
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For I = UsersCopy.Count - 1 To 0 Step -1
                ' The stored ICQ value is upper-cased but not trimmed, while the argument is both.
                If UsersCopy(I).PersonalInfo.ICQ.ToUpper = ICQ Then Return I
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function
    Friend Function FindUSRindexFromShortGUID(ShortGUID As Long, Optional StartIndex As Integer = 0, Optional ByVal MyConnection As Settings.Connection = Nothing, Optional ByRef UserIndex As Integer = -1) As User
        Try
            ' UsersArray is read directly, without the lock or a copy. StartIndex is forced into
            ' 0..Count-1, and an out-of-range value falls back to 0.
            If StartIndex >= UsersArray.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0
            If UsersArray.Count = 0 Then Return Nothing
            ' The search walks down from StartIndex to 0, then up from StartIndex to the end, so
            ' matches at or below StartIndex are preferred. For example, StartIndex 4 of 10 checks
            ' 4,3,2,1,0 and then 4..9.
            For I = StartIndex To 0 Step -1
                Dim Obj = UsersArray(I)
                If IsNothing(Obj) = False Then
                    If Obj.Autorize.ShortGUID = ShortGUID Then
                        ' With a connection given, a user with the right ShortGUID counts only if
                        ' Billing.LinkedToTik3 accepts that connection. UserIndex receives the
                        ' position in UsersArray and is left unchanged when nothing is found.
                        If IsNothing(MyConnection) = False Then
                            If Obj.Billing.LinkedToTik3(MyConnection) = True Then
                                UserIndex = I
                                Return Obj
                            End If
                        Else
                            UserIndex = I
                            Return Obj
                        End If
                    End If
                End If
            Next
            For I = StartIndex To UsersArray.Count - 1
                Dim Obj = UsersArray(I)
                If IsNothing(Obj) = False Then
                    If Obj.Autorize.ShortGUID = ShortGUID Then
                        If IsNothing(MyConnection) = False Then
                            If Obj.Billing.LinkedToTik3(MyConnection) = True Then
                                UserIndex = I
                                Return Obj
                            End If
                        Else
                            UserIndex = I
                            Return Obj
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Return Nothing
    End Function
    Friend Function FindRemovedUSRindexFromShortGUID(ShortGUID As Long) As User
        Try
            ' Same ShortGUID match as FindUSRindexFromShortGUID, but over RemovedUsers and without
            ' the connection filter.
            For I = RemovedUsers.Count - 1 To 0 Step -1
                Dim Obj = RemovedUsers(I)
                If IsNothing(Obj) = False Then If Obj.Autorize.ShortGUID = ShortGUID Then Return Obj
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function
    Friend Function FindUSRindexFromShort2GUID(ShortGUID As Integer, Optional StartIndex As Integer = 0) As Integer
        Try
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            If StartIndex >= UsersCopy.Count Then StartIndex = 0
            If StartIndex < 0 Then StartIndex = 0
            ' Unlike FindUSRindexFromShortGUID, this walks forward from StartIndex to the end and
            ' then wraps to 0..StartIndex-1, so each user is checked exactly once. Matching is on
            ' ShortGUID2.
            For I = StartIndex To UsersCopy.Count - 1
                If UsersCopy(I).Autorize.ShortGUID2 = ShortGUID Then Return I
            Next
            For I = 0 To StartIndex - 1
                If UsersCopy(I).Autorize.ShortGUID2 = ShortGUID Then Return I
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    Friend Function FindUSRindexFromMAC2(MAC As Long, Optional ByRef IP_Obj_Ext As Settings.IP_MAC_Info = Nothing) As Integer
        Try
            Dim UsersCopy As New List(Of User)
            SyncLock UsersArray
                UsersCopy.AddRange(UsersArray)
            End SyncLock
            For Count = UsersCopy.Count - 1 To 0 Step -1
                Dim Obj = UsersCopy(Count)
                If IsNothing(Obj) = False Then
                    ' Users are scanned last to first, and within each user the IP_MAC entries are
                    ' scanned last to first, comparing the numeric MAC_INT.
                    For I = Obj.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim TmpObj = Obj.Autorize.IP_MAC(I)
                        If Obj.Autorize.IP_MAC(I).MAC_INT = MAC Then
                            ' The matching IP_MAC entry is handed back through the ByRef
                            ' parameter, and the user's snapshot index is returned. On no match,
                            ' IP_Obj_Ext keeps the value the caller passed in.
                            IP_Obj_Ext = TmpObj
                            Return Count
                        End If
                    Next
                End If
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

End Module
End Namespace
