' Looks up subscribers in the shared UsersArray by IPv4 address, by address with a prefix length,
' or by MAC. The searches work on a copy of UsersArray or on a list the caller supplies. Most of
' them walk outward from a StartPoint hint, so users near that position are tested first. Users on
' an archived tariff are skipped unless SearchInArchive is set or MyParams.UniqueAndArchive forces
' it on, and optional MikroTik connections further require LinkedToTik3 to report the user as
' linked. Single-result functions stop at the first hit and report its position and address record
' through ByRef parameters, while the plural ones collect every hit into a list; the per-user test
' is delegated to FindIPIndex, FindMACIndex, FindIPinFiled or CompareIPwithRange.
Imports MikroTikClassLibrary
Imports System.IO.Ports
Imports System.Security.Cryptography
Imports System.Security
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Net.Mail
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Charting
Imports DevComponents.DotNetBar.Charting.Interop.Charting
Imports DevComponents.DotNetBar.Charting.Interop
Imports MikroBILL
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports MikroBILL.MobileAPI
Imports Newtonsoft.Json
Imports System.Net.Sockets
Imports Renci.SshNet
Imports MikroBILL.TTelnet
Imports System.Net.NetworkInformation
Imports System.Runtime.CompilerServices
Imports MySqlConnector
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.Xml.Serialization

Namespace ZentaLia
Partial Module FindIndexCore

    ''' <summary>
    ''' Поиск пользователя по IP адресу с найдена авторизация в микротике.
    ''' </summary>
    Public Function FindUserFromIP_old(ByVal IP As String, Optional ByVal StartPoint As Integer = 0, Optional MyConnection As Connection = Nothing, Optional ByRef IP_Obj As IP_MAC_Info = Nothing, Optional ExeptGUID As Long = -1, Optional ByVal SearchInArchive As Boolean = True) As User
        ' Returns the first non-archived user whose address list holds IP. When MyConnection is
        ' given, the user must also be linked to that router. Any exception is logged and the
        ' function falls through to Nothing, which looks the same as no match.
        Try
            If IP.Length < 7 Then Return Nothing
            Dim SimpleArray As New List(Of User)
            ' The snapshot is taken under the UsersArray lock, so the scan below runs without
            ' holding the lock and sees a fixed set of users even if UsersArray changes meanwhile.
            SyncLock UsersArray
                SimpleArray.AddRange(UsersArray)
            End SyncLock
            ' An out-of-range hint is clamped to 0; for example, StartPoint 50 on a 10-user list
            ' starts at 0.
            If StartPoint > SimpleArray.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0
            Dim IPInt As Integer = ConvertIPtoINT(IP)
            ' istart walks up from StartPoint and istop walks down from StartPoint-1. With 5 users
            ' and StartPoint 2, the visiting order is 2, 1, 3, 0, 4, and the loop ends once both
            ' cursors have left the list.
            Dim istart As Integer = StartPoint
            Dim istop As Integer = StartPoint - 1
            While istop > -1 Or istart < SimpleArray.Count
                If istart < SimpleArray.Count Then
                    Dim tempUser = SimpleArray.Item(istart)
                    If Not IsNothing(tempUser) Then
                        If Not tempUser.Billing.Tarif.Archive Then
                            If Not IsNothing(MyConnection) Then
                                If tempUser.Billing.LinkedToTik3(MyConnection, False) Then
                                    ' The upward side stores FindIPIndex's result in IP_Obj, so a
                                    ' hit here hands the matched address record back to the
                                    ' caller.
                                    IP_Obj = FindIPIndex(tempUser, IPInt, False, "", -1, Nothing, False)
                                    If Not IsNothing(IP_Obj) Then
                                        ' A match on the user whose ShortGUID equals ExeptGUID is
                                        ' passed over and the scan goes on, letting a caller look
                                        ' for some other owner of the same address.
                                        If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                            Return tempUser
                                        End If
                                    End If
                                End If
                            Else
                                IP_Obj = FindIPIndex(tempUser, IPInt, False, "", -1, Nothing, False)
                                If Not IsNothing(IP_Obj) Then
                                    If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                        Return tempUser
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' The downward half of the step applies the same archive, router and exclusion
                ' tests to the user at istop.
                If istop > -1 Then
                    Dim tempUser = SimpleArray.Item(istop)
                    If Not IsNothing(tempUser) Then
                        If Not tempUser.Billing.Tarif.Archive Then
                            If Not IsNothing(MyConnection) Then
                                If tempUser.Billing.LinkedToTik3(MyConnection, False) Then
                                    If Not IsNothing(FindIPIndex(tempUser, IPInt, False, "", -1, Nothing, False)) Then
                                        If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                            Return tempUser
                                        End If
                                    End If
                                End If
                            Else
                                If Not IsNothing(FindIPIndex(tempUser, IPInt, False, "", -1, Nothing, False)) Then
                                    If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                        Return tempUser
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                istart += 1
                istop -= 1
            End While
            SimpleArray.Clear()
            SimpleArray = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Поиск пользователя по IP адресу. 
    ''' Обновленная версия, есть возможность подключаться к каждому микротику и проверять авторизацию на нем. 
    ''' </summary>
    Public Function FindUserFromIP2(ByVal IP As Integer, Optional ByVal StartPoint As Integer = 0, Optional MyConnection As List(Of Connection) = Nothing, Optional SearchInArchive As Boolean = False, Optional ByRef UserIndex As Integer = -1, Optional ByRef IP_Obj As IP_MAC_Info = Nothing, Optional AlsoInFields As Boolean = False, Optional ExeptGUID As Long = -1, Optional ByVal ExeptArchive As Boolean = False) As User
        ' Same outward scan as FindUserFromIP_old, but it takes the address as an integer, accepts
        ' a list of router connections and forwards AlsoInFields to FindIPIndex. UserIndex reports
        ' the position of the hit in the snapshot.
        Try
            ' An address of 0 is treated as no address and returns Nothing at once.
            If IP = 0 Then Return Nothing
            Dim SimpleArray As New List(Of User)
            SyncLock UsersArray
                SimpleArray.AddRange(UsersArray)
            End SyncLock
            If StartPoint > SimpleArray.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0
            Dim istart As Integer = StartPoint
            Dim istop As Integer = StartPoint - 1
            ' The order of these two lines matters. The global UniqueAndArchive setting turns
            ' archive search on, and ExeptArchive then overrides both, so ExeptArchive=True always
            ' excludes archived users.
            If MyParams.UniqueAndArchive Then SearchInArchive = True
            If ExeptArchive Then SearchInArchive = False
            While istop > -1 Or istart < SimpleArray.Count
                If istart < SimpleArray.Count Then
                    Dim tempUser = SimpleArray.Item(istart)
                    If Not IsNothing(tempUser) Then
                        ' The Then branch is empty on purpose. Archived users are skipped only
                        ' when SearchInArchive is False, by jumping to skip1.
                        If SearchInArchive Then
                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skip1
                        End If
                        If Not IsNothing(MyConnection) Then

                            ' A user qualifies through any connection in the list that
                            ' LinkedToTik3 reports it as linked to. Connections the user is not
                            ' linked to are simply passed over.
                            For Each conn In MyConnection
                                If tempUser.Billing.LinkedToTik3(conn, False) Then
                                    If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, IP_Obj, AlsoInFields)) Then
                                        ' UserIndex is a position in the local snapshot. It lines
                                        ' up with UsersArray only while that array has not changed
                                        ' since the copy.
                                        UserIndex = istart
                                        If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                            Return tempUser
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, IP_Obj, AlsoInFields)) Then
                                UserIndex = istart
                                If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                    Return tempUser
                                End If
                            End If
                        End If
' This label is the jump target for archived users, so control goes straight on to the downward
' half of the step.
skip1:
                    End If

                End If
                ' The downward half mirrors the upward one and reports istop as UserIndex.
                If istop > -1 Then
                    Dim tempUser = SimpleArray.Item(istop)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then

                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skip2
                        End If
                        If Not IsNothing(MyConnection) Then
                            For Each conn In MyConnection
                                If tempUser.Billing.LinkedToTik3(conn, False) Then
                                    If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, IP_Obj, AlsoInFields)) Then
                                        UserIndex = istop
                                        If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                            Return tempUser
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, IP_Obj, AlsoInFields)) Then
                                UserIndex = istop
                                If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                    Return tempUser
                                End If
                            End If
                        End If
skip2:
                    End If
                End If
                istart += 1
                istop -= 1
            End While
            SimpleArray.Clear()
            SimpleArray = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Поиск пользователя по IP адресу без проверии авторизации в микротике. 
    ''' </summary>
    Public Function FindUserFromIP3(ByVal IP As Integer, Optional ByVal StartPoint As Integer = 0, Optional ByVal SearchInArchive As Boolean = False, Optional ByRef UserIndex As Integer = -1, Optional ByRef IP_Obj As IP_MAC_Info = Nothing, Optional Users As List(Of User) = Nothing, Optional ByRef IP_index As Integer = -1) As User
        ' Router-free variant that tests only the user's own address list and has no exclusion
        ' GUID. It can scan a caller-supplied list instead of UsersArray, and it forwards IP_index
        ' and IP_Obj to FindIPIndex for the per-user test.
        Try
            If IP = 0 Then Return Nothing
            Dim ListIsNothing As Boolean
            ' UsersArray is copied only when no list is supplied. ListIsNothing records that case,
            ' so the cleanup at the end touches only the list created here.
            If IsNothing(Users) Then
                Users = New List(Of User)
                Users.AddRange(UsersArray)
                ListIsNothing = True
            End If
            If StartPoint > Users.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0
            Dim istart As Integer = StartPoint
            Dim istop As Integer = StartPoint - 1
            ' This variant has no ExeptArchive override, so the global setting always wins here.
            If MyParams.UniqueAndArchive Then SearchInArchive = True
            While istop > -1 Or istart < Users.Count
                If istart < Users.Count Then
                    Dim tempUser = Users.Item(istart)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then

                        Else
                            If tempUser.Billing.Tarif.Archive Then
                                GoTo skip1
                            End If
                        End If
                        If Not IsNothing(FindIPIndex(tempUser, IP, False, "", IP_index, IP_Obj, False)) Then
                            UserIndex = istart
                            Return tempUser
                        End If
skip1:

                    End If
                End If
                If istop > -1 Then
                    Dim tempUser = Users.Item(istop)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then

                        Else
                            If tempUser.Billing.Tarif.Archive Then
                                GoTo skip2
                            End If
                        End If
                        If Not IsNothing(FindIPIndex(tempUser, IP, False, "", IP_index, IP_Obj, False)) Then
                            UserIndex = istop
                            Return tempUser
                        End If
skip2:
                    End If
                End If
                istart += 1
                istop -= 1
            End While

            ' Clearing is skipped for a caller's list because Users then refers to the caller's
            ' own object, and emptying it would wipe the caller's data.
            If ListIsNothing Then
                Users.Clear()
                Users = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the first user owning an address that falls within "a.b.c.d" or "a.b.c.d/n". It
    ''' reports the matching entry's index and record and the user's list position through the ByRef
    ''' parameters, and returns Nothing for malformed input or when nothing matches.
    ''' </summary>
    Public Function FindUserFromIP3withRanger(IP_with_Range As String, Optional StartPoint As Integer = 0, Optional SearchInArchive As Boolean = False, Optional ByRef UserIndex As Integer = -1, Optional ByRef IP_Obj As IP_MAC_Info = Nothing, Optional Users As List(Of User) = Nothing, Optional ByRef IP_index As Integer = -1) As User
        ' RangeCore stays 0 when the input has no "/" suffix, and that 0 is what GetIpList2 then
        ' receives.
        Dim RangeCore As Byte
        Try
            If IP_with_Range.Length = 0 Then Return Nothing
            Dim ListIsNothing As Boolean
            If IsNothing(Users) Then
                Users = New List(Of User)
                Users.AddRange(UsersArray)
                ListIsNothing = True
            End If
            Dim ipRangerSplits = IP_with_Range.Split("."c)
            Dim isRanger = False
            ' Input without exactly four dot-separated pieces, such as "10.0.0/24", is rejected.
            If ipRangerSplits.Length <> 4 Then Return Nothing
            Dim ranger = ipRangerSplits(3).Split("/"c)
            If ranger.Length = 2 Then
                ' Byte.TryParse fails on text, negatives and values over 255, and the check below
                ' narrows the prefix to at most 32, so "/33" returns Nothing.
                If Byte.TryParse(ranger(1), RangeCore) Then
                    If RangeCore < 0 Or RangeCore > 32 Then Return Nothing
                    ' The prefix is stripped off so that the fourth octet parses as a plain
                    ' number.
                    ipRangerSplits(3) = ranger(0)
                    isRanger = True
                Else
                    Return Nothing
                End If
            ElseIf ranger.Length <> 1 Then
                Return Nothing
            End If
            Dim ipob(3) As Byte
            For z = 0 To 3
                If Byte.TryParse(ipRangerSplits(z), ipob(z)) = False Then Return Nothing
            Next

            ' GetIpList2 builds a list from the four octets and the prefix. Each user address is
            ' then tested against this list with CompareIPwithRange.
            Dim ip_List As List(Of Long) = GetIpList2(ipob, RangeCore)


            If StartPoint > Users.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0
            Dim istart As Integer = StartPoint
            Dim istop As Integer = StartPoint - 1
            If MyParams.UniqueAndArchive Then SearchInArchive = True

            While istop > -1 Or istart < Users.Count

                If istart < Users.Count Then
                    Dim tempUser = Users.Item(istart)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then
                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skip1
                        End If
                        ' A user's addresses are checked from the last entry back. If several
                        ' entries match, the one with the highest index is reported through
                        ' IP_index and IP_Obj.
                        For ipNum = tempUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim ipo = tempUser.Autorize.IP_MAC.Item(ipNum)
                            If CompareIPwithRange(ipo, ip_List) Then
                                ' All three ByRef outputs are set only on a hit; otherwise they
                                ' keep whatever values the caller passed in.
                                IP_index = ipNum : IP_Obj = ipo : UserIndex = istart : Return tempUser
                            End If
                        Next
skip1:
                    End If
                End If

                If istop > -1 Then
                    Dim tempUser = Users.Item(istop)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then
                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skip2
                        End If
                        For ipNum = tempUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim ipo = tempUser.Autorize.IP_MAC.Item(ipNum)
                            If CompareIPwithRange(ipo, ip_List) Then
                                IP_index = ipNum : IP_Obj = ipo : UserIndex = istop : Return tempUser
                            End If
                        Next
skip2:
                    End If
                End If

                istart += 1
                istop -= 1
            End While
            ' As in FindUserFromIP3, only a list created here is cleared, never one the caller
            ' passed in.
            If ListIsNothing Then
                Users.Clear()
                Users = Nothing
            End If


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the snapshot position of the first matching user instead of the user itself. It
    ''' returns -1 when nothing matches or after a logged exception, and returns 0 at once for an
    ''' address of 0.
    ''' </summary>
    Public Function FindUserFromIP2I(ByVal IP As Integer, Optional MyConnection As Connection = Nothing, Optional ByVal StartPoint As Integer = 0, Optional SearchInArchive As Boolean = False) As Integer
        Try
            If IP = 0 Then Return 0
            Dim SimpleArray As New List(Of User)
            SyncLock UsersArray
                SimpleArray.AddRange(UsersArray)
            End SyncLock
            If StartPoint > UsersArray.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0
            Dim istart As Integer = StartPoint
            Dim istop As Integer = StartPoint - 1
            If MyParams.UniqueAndArchive Then SearchInArchive = True
            ' When MyParams.OnePoolForAll is set, the connection is dropped, so users are matched
            ' on address alone no matter which router they are linked to.
            If MyParams.OnePoolForAll Then MyConnection = Nothing
            While istop > -1 Or istart < SimpleArray.Count
                If istart < SimpleArray.Count Then
                    Dim tempUser = SimpleArray.Item(istart)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then
                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skip1
                        End If
                        If Not IsNothing(MyConnection) Then
                            If tempUser.Billing.LinkedToTik3(MyConnection, False) Then
                                If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                    ' The returned number is the user's position in the snapshot,
                                    ' found by the same outward walk as the other searches.
                                    Return istart
                                End If
                            End If
                        Else
                            If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                Return istart
                            End If
                        End If
skip1:
                    End If
                End If
                If istop > -1 Then
                    Dim tempUser = SimpleArray.Item(istop)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then
                        Else
                            If tempUser.Billing.Tarif.Archive Then
                                GoTo skip2
                            End If
                        End If
                        If Not IsNothing(MyConnection) Then
                            If tempUser.Billing.LinkedToTik3(MyConnection, False) Then
                                If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                    Return istop
                                End If
                            End If
                        Else
                            If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                Return istop
                            End If
                        End If
skip2:
                    End If

                End If
                istart += 1
                istop -= 1
            End While
            SimpleArray.Clear()
            SimpleArray = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Reports whether any personal field of type IP_Address holds IP in FieldValue2. Fields are
    ''' checked from last to first, and the first hit returns True.
    ''' </summary>
    Public Function FindIPinFiled(Usr As User, IP As Integer) As Boolean
        Try
            For i = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                Dim FVInfo = Usr.PersonalInfo.Fields.Item(i)
                If FVInfo.FieldType = FieldTypeInfo.IP_Address Then
                    If (FVInfo.FieldValue2 = IP) Then
                        ' A stored 0 never counts as a match, so an IP of 0 always yields False.
                        If (FVInfo.FieldValue2 <> 0) Then Return True
                    End If
                End If
            Next
        Catch ex As Exception
            ' An exception is logged and reported as False, the same as no match.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Collects every matching user instead of stopping at the first one. It returns Nothing for an
    ''' address of 0 or after a logged exception, and an empty list when nothing matches.
    ''' </summary>
    Public Function FindUsersFromIP5(ByVal IP As Integer, Optional ByVal StartPoint As Integer = 0, Optional MyConnection As List(Of Connection) = Nothing, Optional SearchInArchive As Boolean = False) As List(Of User)
        Try
            If IP = 0 Then Return Nothing
            Dim SimpleArray As New List(Of User)
            SyncLock UsersArray
                SimpleArray.AddRange(UsersArray)
            End SyncLock
            If StartPoint > SimpleArray.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0
            ' TempArray collects hits in visiting order, which runs outward from StartPoint.
            Dim TempArray As New List(Of User)
            Dim istart As Integer = StartPoint
            Dim istop As Integer = StartPoint - 1
            If MyParams.UniqueAndArchive Then SearchInArchive = True
            While istop > -1 Or istart < SimpleArray.Count

                If istart < SimpleArray.Count Then

                    Dim tempUser = SimpleArray.Item(istart)
                    If Not IsNothing(tempUser) Then

                        If SearchInArchive Then

                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skipApp
                        End If

                        If Not IsNothing(MyConnection) Then

                            ' Each connection is tried in turn for the same user. A user linked
                            ' through several listed connections is therefore added once for each
                            ' of them.
                            For Each conn In MyConnection
                                If tempUser.Billing.LinkedToTik3(conn, False) Then
                                    ' On the upward side, a user whose address list lacks IP still
                                    ' qualifies if one of its IP_Address fields holds IP, as
                                    ' checked by FindIPinFiled.
                                    If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                        TempArray.Add(tempUser)

                                    ElseIf FindIPinFiled(tempUser, IP) Then
                                        TempArray.Add(tempUser)
                                    End If
                                End If
                            Next

                        Else
                            If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                TempArray.Add(tempUser)
                            ElseIf FindIPinFiled(tempUser, IP) Then
                                TempArray.Add(tempUser)
                            End If
                        End If
                    End If
                End If
' The skipApp label sits outside the upward If block, so an archived user on the upward side jumps
' straight to the downward half.
skipApp:
                If istop > -1 Then
                    Dim tempUser = SimpleArray.Item(istop)
                    If Not IsNothing(tempUser) Then

                        If SearchInArchive Then
                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skipApp2
                        End If

                        If Not IsNothing(MyConnection) Then
                            For Each conn In MyConnection
                                If tempUser.Billing.LinkedToTik3(conn, False) Then
                                    If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                        TempArray.Add(tempUser)
                                    End If
                                End If
                            Next

                        Else
                            If Not IsNothing(FindIPIndex(tempUser, IP, False, "", -1, Nothing, False)) Then
                                TempArray.Add(tempUser)
                            End If
                        End If
                    End If
                End If
skipApp2:
                istart += 1
                istop -= 1
            End While
            Return TempArray
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects every user whose MAC list contains MAC, using FindMACIndex. It applies the same
    ''' outward scan, archive rules and ExeptGUID exclusion as FindUserFromIP2, but takes a single
    ''' optional connection.
    ''' </summary>
    Public Function FindUsersFromMAC(ByVal MAC As Long, Optional ByVal StartPoint As Integer = 0, Optional MyConnection As Connection = Nothing, Optional SearchInArchive As Boolean = False, Optional ExeptGUID As Long = -1, Optional ByVal ExeptArchive As Boolean = False) As List(Of User)
        ' The list is declared outside the Try, so even after a logged exception the caller gets a
        ' list holding whatever matches were collected before the failure, never Nothing.
        Dim TempArray As New List(Of User)
        Try
            Dim SimpleArray As New List(Of User)
            SyncLock UsersArray
                SimpleArray.AddRange(UsersArray)
            End SyncLock
            If StartPoint > SimpleArray.Count - 1 Then StartPoint = 0
            If StartPoint < 0 Then StartPoint = 0
            If MyParams.UniqueAndArchive Then SearchInArchive = True
            ' ExeptArchive is applied after UniqueAndArchive so that it overrides the global
            ' setting.
            If ExeptArchive Then SearchInArchive = False
            Dim istart As Integer = StartPoint
            Dim istop As Integer = StartPoint - 1
            While istop > -1 Or istart < SimpleArray.Count
                If istart < SimpleArray.Count Then
                    Dim tempUser = SimpleArray.Item(istart)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then
                        Else
                            If tempUser.Billing.Tarif.Archive Then GoTo skip1
                        End If
                        If Not IsNothing(MyConnection) Then
                            If tempUser.Billing.LinkedToTik3(MyConnection, False) Then
                                If Not IsNothing(FindMACIndex(tempUser, MAC, -1)) Then
                                    If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                        TempArray.Add(tempUser)
                                    End If
                                End If
                            End If
                        Else
                            If Not IsNothing(FindMACIndex(tempUser, MAC, -1)) Then
                                If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                    TempArray.Add(tempUser)
                                End If
                            End If
                        End If
' This label is the jump target that skips archived users on the upward side when SearchInArchive
' is False.
skip1:
                    End If
                End If
                If istop > -1 Then
                    Dim tempUser = SimpleArray.Item(istop)
                    If Not IsNothing(tempUser) Then
                        If SearchInArchive Then

                        Else
                            If tempUser.Billing.Tarif.Archive Then
                                GoTo skip2
                            End If
                        End If
                        If Not IsNothing(MyConnection) Then
                            If tempUser.Billing.LinkedToTik3(MyConnection, False) Then
                                If Not IsNothing(FindMACIndex(tempUser, MAC, -1)) Then
                                    If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                        TempArray.Add(tempUser)
                                    End If
                                End If
                            End If
                        Else
                            If Not IsNothing(FindMACIndex(tempUser, MAC, -1)) Then
                                If ExeptGUID <> tempUser.Autorize.ShortGUID Then
                                    TempArray.Add(tempUser)
                                End If
                            End If
                        End If
skip2:
                    End If
                End If
                istart += 1
                istop -= 1
            End While
            SimpleArray.Clear()
            SimpleArray = Nothing
            Return TempArray
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return TempArray
    End Function
    ''' <summary>
    ''' Returns all users holding the dotted address IP. The result can be limited to one router
    ''' index and to dial-in or non-dial-in users, and a "/" in the input switches to a range
    ''' search.
    ''' </summary>
    Public Function FindUsersFromIP(ByVal IP As String, Optional ByVal TikInd As Integer = -1, Optional ByVal DialIn As Integer = -1) As List(Of User)
        Dim TempArray As New List(Of User)
        Try
            ' An empty string gives an empty list, not Nothing.
            If IP.Length = 0 Then Return TempArray
            ' With MyParams.OnePoolForAll set, the router filter is cleared, so TikInd has no
            ' effect.
            If MyParams.OnePoolForAll Then TikInd = -1
            If InStrRev(IP, "/") > 0 Then
                Return FindUsersFromIP(GetIpList(IP, "", False), TikInd, DialIn)
            Else
                Dim SimpleArray As New List(Of User)
                SyncLock UsersArray
                    SimpleArray.AddRange(UsersArray)
                End SyncLock
                ' Unlike the other searches, this one has no StartPoint and scans the whole
                ' snapshot from the last user to the first, so results come out in reverse
                ' UsersArray order.
                For i = SimpleArray.Count - 1 To 0 Step -1
                    Dim tempUser = SimpleArray.Item(i)
                    If Not IsNothing(tempUser) Then
                        ' With DialIn at -1 (the default) or any other value no filter is applied;
                        ' 0 keeps only users whose Autorize.DialIn is False, and 1 keeps only
                        ' those where it is True.
                        Select Case DialIn
                            Case 0
                                If tempUser.Autorize.DialIn Then Continue For 'подключение по радиоточке
                            Case 1
                                If Not tempUser.Autorize.DialIn Then Continue For 'подключение не по радиоточке

                        End Select
                        ' There is no SearchInArchive parameter here, so only the global
                        ' UniqueAndArchive setting lets archived users through.
                        If MyParams.UniqueAndArchive Then

                        Else
                            If tempUser.Billing.Tarif.Archive Then Continue For
                        End If
                        If Not IsNothing(FindIPIndex(tempUser, ConvertIPtoINT(IP), False, "", -1, Nothing, False)) Then
                            ' The router check runs after the address match and uses LinkedToTik2
                            ' with an index rather than a Connection object.
                            If TikInd > -1 Then
                                If tempUser.Billing.LinkedToTik2(TikInd, False) Then TempArray.Add(tempUser)
                            Else
                                TempArray.Add(tempUser)
                            End If
                        End If
                    End If
                Next
                SimpleArray.Clear()
                SimpleArray = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return TempArray
    End Function

End Module
End Namespace
