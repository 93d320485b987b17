' Finds subscribers by IP address, and finds entries by IP, MAC, GUID or id in a user's account
' list, the toponym list, stock types and items, their fields, and the pool held in DHCP_POOL2.
' The three user searches copy UsersArray under its lock, scan the copy from the end, apply the
' dial-in, archive and router filters, and match addresses through one of the FindIPIndex
' overloads. Most lookups are reverse linear scans that skip Nothing entries and return the last
' matching entry in list order. Exceptions are logged with ErrorToLog and not rethrown, so a
' failed lookup returns the same value as a miss. FindInToponymsByID jumps through Toponyms by
' comparing ids, so it only gives correct answers when that list is ordered by ascending id.
Namespace ZentaLia
Partial Module FindIndexCore

    ''' <summary>
    ''' DialIn 0 skips users whose Autorize.DialIn is True, 1 skips users whose flag is False, and
    ''' any other value applies no dial-in filter.
    ''' </summary>
    Public Function FindUsersFromIP3(IP As String, Optional MikroTikObject As MikroTikObjects = Nothing, Optional DialIn As Integer = -1) As List(Of User) '-1-all, 0-Dial-in, 1-via mikrotik
        Dim FoundUsers As New List(Of User)
        Try
            ' An empty string returns an empty list; a Nothing IP throws on Length, and the catch
            ' below also leaves the list empty.
            If IP.Length = 0 Then Return FoundUsers

            ' Input containing a slash goes through GetIpList and FindUsersFromIP4, so matching is
            ' then done against AdditionalIPs rather than each account's own IP_INT.
            If InStrRev(IP, "/", , CompareMethod.Binary) > 0 Then
                Return FindUsersFromIP4(GetIpList(IP, "", False), MikroTikObject, DialIn)
            End If

            Dim UList As New List(Of User)
            Dim UInd As Integer
            ' Users are copied under the lock and scanned outside it, so the lock is held only
            ' briefly; the User objects are still shared with other threads.
            SyncLock UsersArray
                UList.AddRange(UsersArray)
            End SyncLock

            ' Scanning from the end makes FoundUsers list matches in reverse UsersArray order.
            For UInd = UList.Count - 1 To 0 Step -1
                Dim CurrUser As User = UList(UInd)
                If IsNothing(CurrUser) Then Continue For
                Select Case DialIn
                    Case 0
                        If CurrUser.Autorize.DialIn Then Continue For
                    Case 1
                        If Not CurrUser.Autorize.DialIn Then Continue For
                End Select

                ' The empty Then branch means archived-tariff users are kept when UniqueAndArchive
                ' is set and skipped otherwise.
                If MyParams.UniqueAndArchive Then
                Else
                    If CurrUser.Billing.Tarif.Archive Then Continue For
                End If

                ' The integer overload is called with FindInPPP and AlsoInFields off, so only
                ' accounts whose IP_INT equals the address and whose IsCorrectIP is set match; if
                ' ConvertIPtoINT gives 0, that overload takes its text branch with an empty IPs
                ' and finds nothing.
                Dim FoundIP = FindIPIndex(CurrUser, ConvertIPtoINT(IP), False, "", -1, Nothing, False)
                If IsNothing(FoundIP) Then Continue For
                ' When a router object is given but its MyConnection is Nothing, every user is
                ' skipped and the result is empty.
                If IsNothing(MikroTikObject) = False Then
                    Dim MyTik = MikroTikObject.MyConnection
                    If IsNothing(MyTik) Then Continue For
                    If CurrUser.Billing.LinkedToTik3(MikroTikObject.MyConnection, False) = False Then Continue For
                End If
                FoundUsers.Add(CurrUser)
            Next
            UList.Clear() : UList = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return FoundUsers
    End Function

    Public Function FindUsersFromIP4(IP As List(Of String), Optional MikroTikObject As MikroTikObjects = Nothing, Optional DialIn As Integer = -1) As List(Of User) '-1-all, 0-Dial-in, 1-via mikrotik
        Dim FoundUsers As New List(Of User)
        Try
            ' Addresses are held as Long because they are compared against AdditionalIPs in the
            ' list overload of FindIPIndex.
            Dim IPList As New List(Of Long)
            If IP.Count = 0 Then Return FoundUsers
            For Each Item In IP
                Dim IP_INT = ConvertIPtoINT2(Item)
                ' Items that convert to 0 are dropped; if all do, IPList stays empty and no user
                ' can match.
                If IP_INT = 0 Then Continue For
                IPList.Add(IP_INT)
            Next

            Dim UList As New List(Of User)
            Dim UInd As Integer
            SyncLock UsersArray
                UList.AddRange(UsersArray)
            End SyncLock

            For UInd = UList.Count - 1 To 0 Step -1
                Dim CurrUser As User = UList(UInd)
                If IsNothing(CurrUser) Then Continue For
                Select Case DialIn
                    Case 0
                        If CurrUser.Autorize.DialIn Then Continue For
                    Case 1
                        If Not CurrUser.Autorize.DialIn Then Continue For
                End Select

                If MyParams.UniqueAndArchive Then
                Else
                    If CurrUser.Billing.Tarif.Archive Then Continue For
                End If

                ' This overload looks only at each account's AdditionalIPs, never at its IP_INT or
                ' IsCorrectIP.
                Dim FoundIP = FindIPIndex(CurrUser, IPList)
                If IsNothing(FoundIP) Then Continue For
                If IsNothing(MikroTikObject) = False Then
                    Dim MyTik = MikroTikObject.MyConnection
                    If IsNothing(MyTik) Then Continue For
                    If CurrUser.Billing.LinkedToTik3(MikroTikObject.MyConnection, False) = False Then Continue For
                End If
                FoundUsers.Add(CurrUser)
            Next
            UList.Clear() : UList = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return FoundUsers
    End Function

    ''' <summary>
    ''' Returns the account object itself; Nothing entries are skipped and a miss returns Nothing.
    ''' </summary>
    Public Function FindIPindexFromGUID(Usr As User, GUID As Long) As Settings.IP_MAC_Info
        Try
            For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim CurrIP = Usr.Autorize.IP_MAC(i)
                If IsNothing(CurrIP) Then Continue For
                If CurrIP.GUID = GUID Then Return CurrIP
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike FindIPindexFromGUID, entries are not checked for Nothing; such an entry raises an
    ''' exception, which is logged and gives -1 even if an earlier entry matches.
    ''' </summary>
    Public Function FindIPindexFromGUIDi(Usr As User, GUID As Long) As Integer
        Try
            For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                If Usr.Autorize.IP_MAC(i).GUID = GUID Then Return i
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Same filters as FindUsersFromIP4, except the router filter uses an index and LinkedToTik2
    ''' instead of a router object.
    ''' </summary>
    Public Function FindUsersFromIP(IP As List(Of String), Optional TikInd As Integer = -1, Optional DialIn As Integer = -1) As List(Of User) '-1-all, 0-Dial-in, 1-via mikrotik
        Dim FoundUsers As New List(Of User)
        Try
            Dim IPList As New List(Of Long)
            If IP.Count = 0 Then Return FoundUsers
            ' With one shared pool, the router index is cleared so addresses are matched across
            ' all routers.
            If MyParams.OnePoolForAll Then TikInd = -1
            For Each Item In IP
                Dim IP_INT = ConvertIPtoINT2(Item)
                If IP_INT = 0 Then Continue For
                IPList.Add(IP_INT)
            Next

            Dim UList As New List(Of User)
            Dim UInd As Integer
            SyncLock UsersArray
                UList.AddRange(UsersArray)
            End SyncLock

            For UInd = UList.Count - 1 To 0 Step -1
                Dim CurrUser As User = UList(UInd)
                If IsNothing(CurrUser) Then Continue For
                Select Case DialIn
                    Case 0
                        If CurrUser.Autorize.DialIn Then Continue For
                    Case 1
                        If Not CurrUser.Autorize.DialIn Then Continue For
                End Select

                If MyParams.UniqueAndArchive Then
                Else
                    If CurrUser.Billing.Tarif.Archive Then Continue For
                End If

                Dim FoundIP = FindIPIndex(CurrUser, IPList)
                If IsNothing(FoundIP) Then Continue For
                ' Any TikInd below 0, including the default, applies no router filter.
                If TikInd > -1 Then
                    If CurrUser.Billing.LinkedToTik2(TikInd, False) = False Then Continue For
                End If
                FoundUsers.Add(CurrUser)
            Next
            UList.Clear() : UList = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return FoundUsers
    End Function

    ''' <summary>
    ''' For each account from the last, returns it as soon as its AdditionalIPs holds any of the
    ''' given addresses, so the cost grows with accounts times addresses times AdditionalIPs.
    ''' </summary>
    Friend Function FindIPIndex(Usr As User, IP As List(Of Long)) As Settings.IP_MAC_Info
        Try
            For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim CurrIP = Usr.Autorize.IP_MAC(i)
                If IsNothing(CurrIP) Then Continue For
                For Each IP_INT In IP
                    If CurrIP.AdditionalIPs.IndexOf(IP_INT) > -1 Then Return CurrIP
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' No match returns -1.
    ''' </summary>
    Friend Function FindAccIndex2(USR As User, Acc As Integer) As Integer
        ' Matching compares the stored Acc_index field, not the list position; an exception also
        ' yields -1.
        Try
            For i = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim ForIP = USR.Autorize.IP_MAC(i)
                If IsNothing(ForIP) Then Continue For
                If ForIP.Acc_index = Acc Then Return i
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Order of tests: the numeric IP against IP_INT, then IP-type personal fields, then
    ''' PPP_IP_INT; an IP of 0 switches to matching the IPs text. AccIndex and IP_Obj are set only
    ''' when an account itself matches.
    ''' </summary>
    Friend Function FindIPIndex(Usr As User, IP As Integer,
                        Optional FindInPPP As Boolean = False,
                        Optional IPs As String = "",
                        Optional ByRef AccIndex As Integer = -1,
                        Optional ByRef IP_Obj As Settings.IP_MAC_Info = Nothing, Optional AlsoInFields As Boolean = False) As Settings.IP_MAC_Info
        Try
            ' With IP 0 and an empty IPs, neither loop runs and Nothing is returned.
            If IP = 0 Then
                If IPs.Length > 0 Then
                    For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim CurrAcc As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)
                        If IsNothing(CurrAcc) Then Continue For
                        ' Only accounts with no numeric form (IP_INT 0) are compared by text, so
                        ' an account is never matched both ways.
                        If CurrAcc.IP_INT = 0 Then
                            If CurrAcc.IP = IPs Then
                                AccIndex = i : IP_Obj = CurrAcc
                                Return CurrAcc
                            End If
                        End If
                    Next
                    ' PPP text matches are accepted only for accounts that also have a non-empty
                    ' IP.
                    If FindInPPP Then
                        For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim CurrAcc As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)
                            If IsNothing(CurrAcc) Then Continue For
                            If CurrAcc.PPP_IP_INT = 0 Then
                                If CurrAcc.PPP_IP = IPs And CurrAcc.IP.Length > 0 Then
                                    AccIndex = i : IP_Obj = CurrAcc
                                    Return CurrAcc
                                End If
                            End If
                        Next
                    End If
                End If
            Else
                For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                    Dim CurrAcc As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)
                    If IsNothing(CurrAcc) Then Continue For
                    ' An account whose IP_INT matches but whose IsCorrectIP is False is passed
                    ' over here.
                    If CurrAcc.IP_INT = IP And CurrAcc.IsCorrectIP Then
                        AccIndex = i : IP_Obj = CurrAcc
                        Return CurrAcc
                    End If
                Next

                ' A match in an IP_Address personal field returns the user's first account and
                ' leaves AccIndex and IP_Obj unchanged; with no accounts, IP_MAC(0) throws and the
                ' catch returns Nothing.
                If AlsoInFields Then
                    For Ind = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                        Dim CurrField As User.PersonalInfo2.FieldsAndValues = Usr.PersonalInfo.Fields(Ind)
                        If IsNothing(CurrField) Then Continue For
                        If CurrField.FieldType = FieldTypeInfo.IP_Address Then
                            If CurrField.FieldValue2 = IP Then
                                If CurrField.FieldValue2 <> 0 Then
                                    Return Usr.Autorize.IP_MAC(0)
                                End If
                            End If
                        End If
                    Next
                End If

                ' PPP matching runs only after both the account and field tests miss, so an
                ' account's own IP always wins over a PPP address.
                If FindInPPP Then
                    For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim CurrAcc As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)
                        If IsNothing(CurrAcc) Then Continue For
                        If CurrAcc.PPP_IP_INT = IP And CurrAcc.IP.Length > 0 Then
                            AccIndex = i : IP_Obj = CurrAcc
                            Return CurrAcc
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Equivalent to the first text loop of the integer overload: only accounts whose IP_INT is 0
    ''' are compared, and AccIndex is set on a match.
    ''' </summary>
    Friend Function FindIPIndex(Usr As User, IP As String, Optional ByRef AccIndex As Integer = -1) As Settings.IP_MAC_Info
        Try
            For i = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim CurrAcc As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)
                If IsNothing(CurrAcc) Then Continue For
                If CurrAcc.IP_INT = 0 Then
                    If CurrAcc.IP = IP Then
                        AccIndex = i
                        Return CurrAcc
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the IP text of every account whatever its IP_INT, unlike the String overload of
    ''' FindIPIndex.
    ''' </summary>
    Friend Function FindIPIndex2(USR As User, IP As String) As Settings.IP_MAC_Info
        Try
            For i = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim ForIP = USR.Autorize.IP_MAC(i)
                If IsNothing(ForIP) Then Continue For
                If ForIP.IP = IP Then Return ForIP
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares IP_INT without checking IsCorrectIP, so passing 0 can match an account whose IP_INT
    ''' is 0.
    ''' </summary>
    Friend Function FindIPIndex2(USR As User, IP As Integer,
                        Optional ByRef Ind As Integer = -1) As Settings.IP_MAC_Info
        Try
            For i = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim ForIP = USR.Autorize.IP_MAC(i)
                If IsNothing(ForIP) Then Continue For
                If ForIP.IP_INT = IP Then Ind = i : Return ForIP
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the numeric MAC_INT; AccIndex is set only on a match and a miss returns Nothing.
    ''' </summary>
    Friend Function FindMACIndex(USR As User, MAC As Long, Optional ByRef AccIndex As Integer = -1) As Settings.IP_MAC_Info
        Dim Fnd As Settings.IP_MAC_Info = Nothing
        Try
            For i = USR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim ForIP = USR.Autorize.IP_MAC(i)
                If IsNothing(ForIP) Then Continue For
                If ForIP.MAC_INT = MAC Then AccIndex = i : Return ForIP
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Fnd
    End Function

    ''' <summary>
    ''' Returns the last toponym with the id, or Nothing on a miss or error.
    ''' </summary>
    Friend Function FindToponymByID(ID As Long) As Settings.ToponymsClass
        Try
            For i = MyParams.Toponyms.Count - 1 To 0 Step -1
                If IsNothing(MyParams.Toponyms(i)) Then Continue For
                Dim CurrID = MyParams.Toponyms(i).id
                If CurrID = ID Then Return MyParams.Toponyms(i)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the index of the last toponym with that parent; a miss or error returns 0, the same
    ''' value as a match at index 0.
    ''' </summary>
    Friend Function FindToponymByParent(Parent As Long) As Integer
        Try
            For i = MyParams.Toponyms.Count - 1 To 0 Step -1
                Dim CurrTopo = MyParams.Toponyms(i)
                If IsNothing(CurrTopo) Then Continue For
                Dim CurrParent = CurrTopo.Parent
                If CurrParent = Parent Then Return i
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' A negative Parent returns -1 at once; otherwise the name is compared only among toponyms
    ''' whose Parent equals it, and the Toponym argument is not consulted.
    ''' </summary>
    Friend Function FindAddressComponentID(Name As String, Toponym As Integer, Parent As Integer) As Long
        Try
            If Parent < 0 Then Return -1

            For i = MyParams.Toponyms.Count - 1 To 0 Step -1
                Dim CurrTopo = MyParams.Toponyms(i)
                If IsNothing(CurrTopo) Then Continue For
                If CurrTopo.Parent <> Parent Then Continue For
                If CurrTopo.Name = Name Then
                    Return CurrTopo.id
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Recursive search: StartPos is the index to test, PrevStartPos the previously tested index,
    ''' and EndRangePos the bound; a step under 6, or a backward step, falls back to a linear scan.
    ''' </summary>
    Public Function FindInToponymsByID(SearchVal As Long, StartPos As Integer, PrevStartPos As Integer, EndRangePos As Integer) As Integer
        Try
            If SearchVal < 0 Then Return -1
            Dim SearchRange As Integer = StartPos - PrevStartPos

            ' A negative range, produced by every backward jump, scans from index 0 to
            ' EndRangePos; a short forward range scans from StartPos to EndRangePos.
            If SearchRange < 6 Then
                For i = If(SearchRange < 0, 0, StartPos) To EndRangePos
                    If IsNothing(MyParams.Toponyms(i)) Then Continue For
                    If MyParams.Toponyms(i).id = SearchVal Then Return i
                Next
                Return -1
            End If

            Dim ValAtStartPos As Long
            ' A StartPos outside the list returns -1 before any id is read.
            If StartPos >= 0 And StartPos < MyParams.Toponyms.Count Then
                ValAtStartPos = MyParams.Toponyms(StartPos).id
            Else
                Return -1
            End If

            ' Every branch inside returns, so the body runs at most once; progress comes from the
            ' recursive calls.
            Do Until StartPos >= MyParams.Toponyms.Count
                If SearchVal < ValAtStartPos Then
                    ' Example: (SearchVal, 76, 50, 99) with SearchVal below the id at 76 gives
                    ' NewPos ceil(76 - 11.5) - 1 = 64 and recurses with (64, 76, 76); the range 64
                    ' - 76 is negative, so indexes 0 to 76 are scanned.
                    Dim NewPos = CInt(Math.Ceiling(StartPos + (StartPos - EndRangePos) / 2) - 1)
                    ' NewPos reaches StartPos only when EndRangePos is below StartPos, so then
                    ' only StartPos itself is tested.
                    If NewPos >= StartPos Then
                        If MyParams.Toponyms(StartPos).id = SearchVal Then Return StartPos
                        Return -1
                    Else
                        If EndRangePos = StartPos Then Return -1
                        If NewPos < 0 Then NewPos = 0
                        EndRangePos = StartPos
                        Return FindInToponymsByID(SearchVal, NewPos, StartPos, EndRangePos)
                    End If
                ElseIf SearchVal = ValAtStartPos Then
                    Dim RetVal As Integer = StartPos
                    ' And evaluates both sides, so the Exit Do below stops RetVal before the list
                    ' is indexed at -1; the walk returns the lowest index of a run of equal ids.
                    Do While MyParams.Toponyms(RetVal).id = SearchVal And RetVal >= 0
                        RetVal -= 1
                        If RetVal < 0 Then Exit Do
                    Loop
                    Return RetVal + 1
                Else
                    ' Example: (SearchVal, 50, 0, 99) with SearchVal above the id at 50 gives
                    ' NewPos ceil(50 + 24.5) + 1 = 76, then recurses with (76, 50, 99).
                    Dim NewPos = CInt(Math.Ceiling(StartPos + (EndRangePos - StartPos) / 2) + 1)
                    ' NewPos can fall to StartPos or below only when EndRangePos is at least two
                    ' below StartPos.
                    If NewPos <= StartPos Then
                        If MyParams.Toponyms(StartPos).id = SearchVal Then Return StartPos
                        Return -1
                    Else
                        If EndRangePos = StartPos Then Return -1
                        Return FindInToponymsByID(SearchVal, NewPos, StartPos, EndRangePos)
                    End If

                End If
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Extension on a field list; returns the last field with the GUID, or Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function FindFieldInList(Fields As List(Of User.PersonalInfo2.FieldsAndValues), GUID As Long) As User.PersonalInfo2.FieldsAndValues
        Try
            For Ind = Fields.Count - 1 To 0 Step -1
                Dim CurrField = Fields(Ind)
                If IsNothing(CurrField) Then Continue For
                If CurrField.FieldGUID = GUID Then Return CurrField
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches the stock type's field definitions by GUID; a miss or error returns Nothing.
    ''' </summary>
    Public Function FindFieldsInStock(Field_GUID As Long, Stock As Settings.StockTypeInfo) As Settings.Fields
        Try
            For i = Stock.Fields.Count - 1 To 0 Step -1
                Dim CurrField = Stock.Fields(i)
                If IsNothing(CurrField) Then Continue For
                If CurrField.GUID = Field_GUID Then Return CurrField
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches the field values of a stock item by FieldGUID; a miss or error returns Nothing.
    ''' </summary>
    Public Function FindFieldsInStockItem(Field_GUID As Long, StockItem As Settings.StockItemInfo) As User.PersonalInfo2.FieldsAndValues
        Try
            For i = StockItem.Fields.Count - 1 To 0 Step -1
                Dim CurrField = StockItem.Fields(i)
                If IsNothing(CurrField) Then Continue For
                If CurrField.FieldGUID = Field_GUID Then Return CurrField
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ind is set only on a match, so on a miss it keeps whatever value the caller passed.
    ''' </summary>
    Public Function FindStockType(GUID As Long, Optional ByRef Ind As Integer = -1) As Settings.StockTypeInfo
        Try
            For Ind2 = MyParams.StockTypes.Count - 1 To 0 Step -1
                Dim Curr = MyParams.StockTypes(Ind2)
                If IsNothing(Curr) Then Continue For
                If Curr.GUID = GUID Then Ind = Ind2 : Return Curr
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same contract as FindStockType, applied to MyParams.StockItems.
    ''' </summary>
    Public Function FindStockItems(GUID As Long, Optional ByRef Ind As Integer = -1) As Settings.StockItemInfo
        Try
            For Ind2 = MyParams.StockItems.Count - 1 To 0 Step -1
                Dim Curr = MyParams.StockItems(Ind2)
                If IsNothing(Curr) Then Continue For
                If Curr.GUID = GUID Then Ind = Ind2 : Return Curr
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' LastCenter is passed straight to FastFindIPindexInPool_Core; a negative result from it is
    ''' returned unchanged.
    ''' </summary>
    Friend Function FastFindIPindexInPool(IP_INT As Integer, Optional ByRef LastCenter As Integer = -1) As Integer
        Try
            Dim Ind = FastFindIPindexInPool_Core(IP_INT, 0, DHCP_POOL2.Count - 1, LastCenter)
            ' The core may land anywhere in a run of equal IP_INT values; walking back returns the
            ' first one, for example values 5, 7, 7, 7, 9 with a hit at index 3 give 1.
            If Ind > -1 Then
                Do While Ind > 0
                    If Ind > 0 Then
                        If DHCP_POOL2(Ind - 1).IP_INT = IP_INT Then
                            Ind -= 1
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
            End If
            Return Ind
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

End Module
End Namespace
