' Looks up entries in the shared UsersArray, and also in RemovedUsers, caller-supplied user lists
' and the client service list, by MAC address, login, client name, tariff, phone or mail. Each
' lookup returns the matching User, its index, or -1/Nothing when nothing matches. Most functions
' first copy UsersArray under SyncLock and then scan the copy without holding the lock, so a
' returned index refers to the order at copy time. Login matching covers the primary login plus
' the additional credentials stored on IP_MAC entries from index 1 up, and several functions
' compare precomputed hashes instead of strings. Every function catches exceptions, passes them to
' ErrorToLog and returns its not-found value.
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports Microsoft.VisualBasic.CompilerServices
Imports Newtonsoft.Json
Imports OpenPop.Pop3
Imports Renci.SshNet.Messages
Imports Renci.SshNet.Security.Cryptography

Namespace ZentaLia
Partial Module FindIndexCore

    ''' <summary>
    ''' Returns the snapshot index of the user that owns an IP_MAC entry with the given MAC, and
    ''' hands that entry back through IP_Obj_Ext. It returns -1 when nothing matches or an error
    ''' occurs, and in that case IP_Obj_Ext is left as passed.
    ''' </summary>
    Friend Function FindUSRindexFromMAC_old(MAC As String, Optional ByRef IP_Obj_Ext As Settings.IP_MAC_Info = Nothing) As Integer

        Try
            ' The lock is held only while copying; the scan below runs on the copy, so writers to
            ' UsersArray are not blocked during the search.
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock
            ' Strings shorter than 8 characters are rejected before any parsing is tried.
            If MAC.Length < 8 Then Return -1
            MAC = MAC.ToLower()
            Dim Mac2Int64 As Int64 = 0
            ' Colons are removed and the rest is read as hexadecimal. For example,
            ' "00:00:00:00:01:0A" becomes "00000000010a" and parses to 266. If parsing fails,
            ' Mac2Int64 is 0.
            Int64.TryParse(MAC.Replace(":", ""), Globalization.NumberStyles.HexNumber, Nothing, Mac2Int64)
            ' Users are scanned from the last index down, so when several users hold the same MAC
            ' the one with the highest index is returned.
            For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    For INT_LISTCYOCLE2 As Integer = User_X.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IP_OBJ As Settings.IP_MAC_Info = User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2)
                        If User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).MAC_INT = Mac2Int64 Then
                            IP_Obj_Ext = IP_OBJ
                            Return INT_LISTCYOCLE
                        End If
                    Next
                End If
            Next

            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Finds the user that owns a lease MAC, optionally filtered by dial-in kind, router connection
    ''' and DHCP server name. It searches from StartIndex to the end, then wraps to the entries
    ''' before StartIndex. On success, UserIndex gets the snapshot index and MACind gets the IP_MAC
    ''' index. UserIndex is reset to -1 up front, while MACind keeps its passed value when nothing
    ''' matches.
    ''' </summary>
    Friend Function FindUSRindexFromLeaseMAC2(MAC As Long, MyConn As Settings.Connection, OnlyCurMac As Boolean, DialIn As Integer, Optional StartIndex As Integer = 0, Optional ByVal DHCPserver As String = "", Optional ByRef UserIndex As Integer = -1, Optional ByRef MACind As Integer = -1) As User

        UserIndex = -1
        Try
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock

            ' First pass: StartIndex up to the last user. With 10 users and StartIndex 6, it
            ' checks 6..9, and the second pass checks 0..5.
            For INT_LISTCYOCLE As Integer = StartIndex To Curr_MyUsr_Copy.Count - 1
                ' A negative StartIndex is moved to 0 and StartIndex itself is zeroed. This makes
                ' the wrap-around pass below empty, because that pass ends at StartIndex - 1 = -1.
                If (INT_LISTCYOCLE < 0) Then
                    INT_LISTCYOCLE = 0
                    StartIndex = 0
                End If
                If (INT_LISTCYOCLE > Curr_MyUsr_Copy.Count - 1) Then
                    Exit For
                End If
                Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    ' DialIn 0 keeps only users without a dial-in name, and 1 keeps only users
                    ' with one; any other value applies no filter.
                    Select Case DialIn
                        Case 0
                            If User_X.Autorize.DialInName.Length > 0 Then Continue For
                        Case 1
                            If User_X.Autorize.DialInName.Length = 0 Then Continue For
                    End Select
                    ' With no connection, every user qualifies; otherwise the user must be linked
                    ' to that connection through LinkedToTik3.
                    If IsNothing(MyConn) Then

                    ElseIf Not User_X.Billing.LinkedToTik3(MyConn, False) Then
                        Continue For

                    End If

                    ' The server name is resolved once per user, before the MAC loop, and is
                    ' compared with DHCPserver only after a MAC match.
                    Dim ServerName = GetDHCP_Server(User_X, MyConn)

                    For INT_LISTCYOCLE2 As Integer = User_X.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IP_OBJ As Settings.IP_MAC_Info = User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2)
                        If IP_OBJ.MAC_INT = MAC Then

                            ' An empty DHCPserver accepts any server. Otherwise, a MAC match on a
                            ' different server is skipped and the search goes on with the user's
                            ' next IP_MAC entry.
                            If (DHCPserver.Length = 0) Then
                            ElseIf ServerName <> DHCPserver Then
                                Continue For
                            End If
                            MACind = INT_LISTCYOCLE2
                            UserIndex = INT_LISTCYOCLE
                            Return User_X
                        End If
                    Next
                End If
            Next

            ' The second pass covers indices 0 through StartIndex - 1, clamped to the last index.
            ' A StartIndex past the end (for example 15 with 10 users) makes the first pass empty,
            ' so this pass scans all of 0..9.
            Dim Int_GoodLogin = StartIndex - 1
            If Int_GoodLogin > Curr_MyUsr_Copy.Count - 1 Then
                Int_GoodLogin = Curr_MyUsr_Copy.Count - 1
            End If

            For INT_LISTCYOCLE As Integer = 0 To Int_GoodLogin
                Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    ' In this pass the dial-in filter reads the Autorize.DialIn flag rather than
                    ' the length of the dial-in name.
                    Select Case DialIn
                        Case 0
                            If User_X.Autorize.DialIn Then Continue For
                        Case 1
                            If Not User_X.Autorize.DialIn Then Continue For
                    End Select

                    If IsNothing(MyConn) Then

                    ElseIf Not User_X.Billing.LinkedToTik3(MyConn, False) Then
                        Continue For
                    End If

                    For INT_LISTCYOCLE2 = User_X.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IP_OBJ As Settings.IP_MAC_Info = User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2)
                        If IP_OBJ.MAC_INT = MAC Then


                            ' Here the server name compared with DHCPserver is taken from the
                            ' user's billing group rather than from GetDHCP_Server.
                            If (DHCPserver.Length = 0) Then
                            ElseIf User_X.Billing.Group.DHCP_Server <> DHCPserver Then
                                Continue For
                            End If

                            UserIndex = INT_LISTCYOCLE
                            MACind = INT_LISTCYOCLE2
                            Return User_X
                        End If
                    Next
                End If
            Next
            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the highest snapshot index whose client name and tariff name both equal the inputs.
    ''' Case is ignored by comparing upper-cased inputs with the stored ClientUP and Tarif.NameUP.
    ''' Returns -1 otherwise.
    ''' </summary>
    Friend Function FindUSRInTarif(Name As String, Tarif As String) As Integer

        Try
            Dim NAMEUP = Name.ToUpper
            Dim TARIFUP = Tarif.ToUpper
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock
            For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    ' And evaluates both sides, so Billing.Tarif is read even when the client name
                    ' already differs.
                    If User_X.Autorize.ClientUP = NAMEUP And User_X.Billing.Tarif.NameUP = TARIFUP Then
                        Return INT_LISTCYOCLE
                    End If
                End If
            Next
            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Returns the highest-index user whose MobileTel or Mail equals the input exactly
    ''' (case-sensitive), or Nothing when no user matches.
    ''' </summary>
    Friend Function FindUsrIndexFromTelOrEmail(TelOrMail As String) As User

        Try
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock
            For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)

                If Not IsNothing(User_X) Then
                    If User_X.PersonalInfo.MobileTel = TelOrMail Or User_X.PersonalInfo.Mail = TelOrMail Then
                        Return User_X
                    End If
                End If
            Next

            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the snapshot index of a user whose client name matches Name. The search can be
    ''' restricted to users linked to router index TikInd and to users on non-archived tariffs.
    ''' Returns -1 when none matches.
    ''' </summary>
    Friend Function FindUSRindexI(Name As String, Optional R As Boolean = False, Optional TikInd As Integer = -1, Optional SkipArchived As Boolean = False) As Integer
        Try
            ' When the UniqueAndArchive setting is on, archived users are always searched,
            ' whatever the caller asked.
            If MyParams.UniqueAndArchive = True Then SkipArchived = False
            R = True
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock

            If R = False Then
                Dim NAMElw = Name
                For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                    Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                    If Not IsNothing(User_X) Then
                        If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                        If User_X.Autorize.Client = NAMElw Then
                            ' TikInd -1 accepts a match on any router. Otherwise the user must be
                            ' linked to that index through LinkedToTik2, and a name match on
                            ' another router lets the scan continue.
                            If TikInd = -1 Then
                                Return INT_LISTCYOCLE
                            ElseIf User_X.Billing.LinkedToTik2(TikInd, False) Then
                                Return INT_LISTCYOCLE
                            End If
                        End If
                    End If
                Next
            Else
                ' Case-insensitive branch: Name is upper-cased and compared with the stored
                ' ClientUP. It scans upward, so the lowest matching index is returned.
                Dim NAMEUP = Name.ToUpper
                For INT_LISTCYOCLE As Integer = 0 To UsersArray.Count - 1
                    Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                    If Not IsNothing(User_X) Then
                        If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                        If User_X.Autorize.ClientUP = NAMEUP Then
                            If TikInd = -1 Then
                                Return INT_LISTCYOCLE
                            ElseIf User_X.Billing.LinkedToTik2(TikInd, False) Then
                                Return INT_LISTCYOCLE
                            End If
                        End If
                    End If
                Next
            End If
            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Finds a user by comparing Name's String.GetHashCode with the stored ClientIntHash. The match
    ''' is therefore case-sensitive and depends on that field being produced by the same hash in the
    ''' same process. Two distinct names can share a hash.
    ''' </summary>
    Friend Function FindUSRindex(Name As String, Optional R As Boolean = False, Optional TikInd As Integer = -1, Optional SkipArchived As Boolean = False, Optional ExeptGUID As Int64 = -1) As User

        Try
            If MyParams.UniqueAndArchive = True Then SkipArchived = False
            Dim HName = Name.GetHashCode
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock
            For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    ' Same UniqueAndArchive rule as above: archived users are skipped only when
                    ' SkipArchived survives that override.
                    If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                    If User_X.Autorize.ClientIntHash = HName Then
                        If TikInd = -1 Then
                            ' A user whose ShortGUID equals ExeptGUID is passed over, so a caller
                            ' can look for another user holding the same name. The default -1
                            ' excludes only a user whose ShortGUID is -1.
                            If User_X.Autorize.ShortGUID = ExeptGUID Then
                            Else
                                Return User_X
                            End If
                        ElseIf User_X.Billing.LinkedToTik2(TikInd, False) Then
                            If User_X.Autorize.ShortGUID = ExeptGUID Then
                            Else
                                Return User_X
                            End If
                        End If
                    End If
                End If
            Next
            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Hash-based variant that returns the User itself. One branch compares Name's hash with
    ''' ClientIntHash. The other compares the hash of the upper-cased name with ClientUPIntHash,
    ''' giving a case-insensitive match.
    ''' </summary>
    Friend Function FindUSRindexH(Name As String, Optional R As Boolean = False, Optional TikInd As Integer = -1, Optional SkipArchived As Boolean = False) As User
        Try
            If MyParams.UniqueAndArchive = True Then SkipArchived = False
            R = True
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock
            If R = False Then
                Dim NAMElw = Name.GetHashCode
                For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                    Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                    If Not IsNothing(User_X) Then
                        If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                        If User_X.Autorize.ClientIntHash = NAMElw Then
                            If TikInd = -1 Then
                                Return User_X
                            ElseIf User_X.Billing.LinkedToTik2(TikInd, False) Then
                                Return User_X
                            End If
                        End If
                    End If
                Next
            Else
                ' Upper-casing before hashing makes "bob" and "BOB" produce the same value, which
                ' matches a user whose ClientUPIntHash was built from "BOB".
                Dim NAMEUP = Name.ToUpper.GetHashCode
                For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                    Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                    If Not IsNothing(User_X) Then
                        If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                        If User_X.Autorize.ClientUPIntHash = NAMEUP Then
                            If TikInd = -1 Then
                                Return User_X
                            ElseIf User_X.Billing.LinkedToTik2(TikInd, False) Then
                                Return User_X
                            End If
                        End If
                    End If
                Next
            End If
            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a user by primary or additional login, ignoring case, searching outward from StartPos
    ''' in both directions so users near StartPos are checked first. LoginNumber gets the position
    ''' of the match in that user's login list. When MTikObject is set, only users linked to its
    ''' connection qualify.
    ''' </summary>
    Friend Function FindUSRindex5(Name As String, Optional ByVal MTikObject As MikroTikObjects = Nothing, Optional SkipArchived As Boolean = False, Optional StartPos As Integer = 0, Optional ByRef LoginNumber As Integer = -1) As User
        Try
            If MyParams.UniqueAndArchive = True Then SkipArchived = False
            ' An empty name returns Nothing at once, before any copy is made.
            If Name.Length < 1 Then Return Nothing
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock
            Dim uName = Name.ToUpper
            ' Out-of-range StartPos values fall back to 0, which turns the search into a plain
            ' upward scan.
            If StartPos >= Curr_MyUsr_Copy.Count Then StartPos = 0
            If StartPos < 0 Then StartPos = 0
            Dim tr = 0
Retry:
            ' Each loop step checks one index above, starting at StartPos, and one below, starting
            ' at StartPos - 1. With 6 users and StartPos 3, the pairs are (3,2), (4,1), (5,0),
            ' after which both sides are exhausted.
            Dim INT_LISTCYOCLE As Integer = StartPos
            Dim INT_LISTCYOCLE_DOWN As Integer = StartPos - 1
            Do While INT_LISTCYOCLE_DOWN > -1 Or INT_LISTCYOCLE < Curr_MyUsr_Copy.Count
                If INT_LISTCYOCLE < Curr_MyUsr_Copy.Count Then
                    Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                    If Not IsNothing(User_X) Then
                        ' An archived user on the upward side jumps straight to the downward check
                        ' for this step.
                        If (SkipArchived And User_X.Billing.Tarif.Archive) Then GoTo CheckDown
                        If Not IsNothing(MTikObject) Then
                            Dim MyConn As Settings.Connection = MTikObject.MyConnection
                            ' A MikroTik object with no connection leaves the upward user
                            ' unmatched.
                            If Not IsNothing(MyConn) Then


                                If User_X.Billing.LinkedToTik3(MyConn, False) Then
                                    ' Position 0 holds the primary login, followed in order by
                                    ' non-empty additional logins from IP_MAC index 1 up.
                                    ' LoginNumber therefore counts only non-empty entries.
                                    Dim LoginList As New List(Of String)
                                    LoginList.Add(User_X.Autorize.LoginUP)
                                    For INT_LISTCYOCLE2 = 1 To User_X.Autorize.IP_MAC.Count - 1
                                        If User_X.Autorize.IP_MAC(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP.Length > 0 Then LoginList.Add(User_X.Autorize.IP_MAC(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP)
                                    Next
                                    LoginNumber = LoginList.IndexOf(uName)
                                    If LoginNumber > -1 Then
                                        Return User_X
                                    End If
                                End If
                            End If
                        Else
                            Dim LoginList As New List(Of String)
                            LoginList.Add(User_X.Autorize.LoginUP)
                            For INT_LISTCYOCLE2 = 1 To User_X.Autorize.IP_MAC.Count - 1
                                If User_X.Autorize.IP_MAC(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP.Length > 0 Then LoginList.Add(User_X.Autorize.IP_MAC(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP)
                            Next
                            LoginNumber = LoginList.IndexOf(uName)
                            If LoginNumber > -1 Then
                                Return User_X
                            End If
                        End If
                    End If
                End If
CheckDown:
                If INT_LISTCYOCLE_DOWN > -1 Then
                    Dim User_Y As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE_DOWN)
                    If Not IsNothing(User_Y) Then
                        ' An archived user on the downward side moves the search on to the next
                        ' pair.
                        If (SkipArchived And User_Y.Billing.Tarif.Archive) Then GoTo NextPair


                        ' On the downward side, a user is examined only when its upper-cased
                        ' primary login equals uName. The login list is then built and searched to
                        ' set LoginNumber.
                        If User_Y.Autorize.LoginUP = uName Then
                            If Not IsNothing(MTikObject) Then
                                Dim MyConn As Settings.Connection = MTikObject.MyConnection
                                If Not IsNothing(MyConn) Then
                                    If User_Y.Billing.LinkedToTik3(MyConn, False) Then
                                        Dim LoginList As New List(Of String)
                                        LoginList.Add(User_Y.Autorize.Login)
                                        For INT_LISTCYOCLE2 = 1 To User_Y.Autorize.IP_MAC.Count - 1
                                            LoginList.Add(User_Y.Autorize.IP_MAC(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP)
                                        Next
                                        LoginNumber = LoginList.IndexOf(uName)
                                        If LoginNumber > -1 Then
                                            Return User_Y
                                        End If
                                    End If
                                End If
                            Else
                                Dim LoginList As New List(Of String)
                                LoginList.Add(User_Y.Autorize.Login)
                                For INT_LISTCYOCLE2 = 1 To User_Y.Autorize.IP_MAC.Count - 1
                                    LoginList.Add(User_Y.Autorize.IP_MAC(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP)
                                Next
                                LoginNumber = LoginList.IndexOf(uName)
                                If LoginNumber > -1 Then
                                    Return User_Y
                                End If
                            End If
                        End If
                    End If
                End If
NextPair:
                INT_LISTCYOCLE += 1
                INT_LISTCYOCLE_DOWN -= 1
            Loop
            ' After a full sweep, a second sweep from position 0 runs only when the first started
            ' elsewhere; tr limits this to a single retry.
            tr += 1
            If tr < 2 Then
                If StartPos = 0 Then GoTo ExitL
                StartPos = 0
                GoTo Retry
            End If
ExitL:
            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a user by hashing Name and looking the hash up among the hashes of the primary login
    ''' and every non-empty additional login. The search can be restricted to users linked to
    ''' MyConnection and to non-archived tariffs. IgnoreCase upper-cases Name first and compares
    ''' against the upper-case hashes. SkipArchive is not overridden by UniqueAndArchive here.
    ''' </summary>
    Friend Function FindUSRindex2(Name As String, Optional MyConnection As Settings.Connection = Nothing, Optional IgnoreCase As Boolean = False, Optional ExeptGUID As Int64 = -1, Optional SkipArchive As Boolean = False) As User
        Try
            If Name.Length < 1 Then Return Nothing
            If IgnoreCase Then Name = Name.ToUpper
            Dim NameHash = Name.GetHashCode
            Dim Curr_MyUsr_Copy As List(Of User) = New List(Of User)
            SyncLock UsersArray
                Curr_MyUsr_Copy.AddRange(UsersArray)
            End SyncLock
            For INT_LISTCYOCLE As Integer = Curr_MyUsr_Copy.Count - 1 To 0 Step -1
                Dim User_X As User = Curr_MyUsr_Copy.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    If (SkipArchive And User_X.Billing.Tarif.Archive) Then Continue For
                    Dim LinkedToTik3 As Boolean
                    If IsNothing(MyConnection) Then
                    Else
                        If Not User_X.Billing.LinkedToTik3(MyConnection, False) Then
                            LinkedToTik3 = False
                            Continue For
                        End If
                    End If

                    ' Only membership in this list matters; the position found is not returned to
                    ' the caller.
                    Dim LoginList As New List(Of Int32)
                    If IgnoreCase Then
                        LoginList.Add(User_X.Autorize.LoginUPIntHash)
                    Else
                        LoginList.Add(User_X.Autorize.LoginIntHash)
                    End If

                    For INT_LISTCYOCLE2 = 1 To User_X.Autorize.IP_MAC.Count - 1
                        If User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP.Length > 0 Then
                            If IgnoreCase Then
                                LoginList.Add(User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.LoginUPIntHash)
                            Else
                                LoginList.Add(User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.LoginIntHash)
                            End If
                        End If
                    Next
                    Dim Login_In_Lst As Int32
                    Login_In_Lst = LoginList.IndexOf(NameHash)

                    ' ExeptGUID lets a caller find a user other than the one with that ShortGUID.
                    ' When the excluded user matches, the scan continues downward.
                    If Login_In_Lst > -1 Then
                        If User_X.Autorize.ShortGUID = ExeptGUID Then
                        Else
                            Return User_X
                        End If
                    End If
                End If
            Next
            Curr_MyUsr_Copy.Clear()
            Curr_MyUsr_Copy = Nothing


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches a caller-supplied list instead of UsersArray, without locking or copying, by exact
    ''' case-sensitive login. LoginNumber is 0 for the primary login or the IP_MAC index of the
    ''' matching additional credential; UserIndex is the list index.
    ''' </summary>
    Friend Function FindUSRindex2I2(Login As String, MyUsers As List(Of User), Optional SkipArchived As Boolean = False, Optional StartPos As Integer = 0, Optional ByRef LoginNumber As Integer = -1, Optional ByRef UserIndex As Integer = -1) As User

        Try
            If MyParams.UniqueAndArchive = True Then SkipArchived = False
            For INT_LISTCYOCLE = MyUsers.Count - 1 To 0 Step -1
                Dim User_X As User = MyUsers.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                    If User_X.Autorize.Login = Login Then
                        LoginNumber = 0
                        UserIndex = INT_LISTCYOCLE
                        Return User_X
                    End If
                    ' Additional credentials are checked from the last IP_MAC entry down to index
                    ' 1. Entry 0 is never consulted as an additional credential.
                    For INT_LISTCYOCLE2 = User_X.Autorize.IP_MAC.Count - 1 To 1 Step -1
                        If User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.Login = Login Then
                            UserIndex = INT_LISTCYOCLE
                            LoginNumber = INT_LISTCYOCLE2
                            Return User_X
                        End If
                    Next

                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Hash-based counterpart of the exact-login search over a caller-supplied list. It also
    ''' returns, through IPobj, the IP_MAC entry tied to the matched login.
    ''' </summary>
    Friend Function FindUSRindex2I(NameHash As Integer, MyUsers As List(Of User), Optional SkipArchived As Boolean = False, Optional StartPos As Integer = 0, Optional ByRef LoginNumber As Integer = -1, Optional ByRef UserIndex As Integer = -1, Optional ByRef IPobj As Settings.IP_MAC_Info = Nothing) As User
        Try
            If MyParams.UniqueAndArchive = True Then SkipArchived = False
            For INT_LISTCYOCLE = MyUsers.Count - 1 To 0 Step -1
                Dim User_X As User = MyUsers.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                    If User_X.Autorize.LoginIntHash = NameHash Then
                        LoginNumber = 0
                        UserIndex = INT_LISTCYOCLE
                        ' A primary-login match hands back the first IP_MAC entry, the same slot
                        ' that LoginNumber 0 refers to.
                        IPobj = User_X.Autorize.IP_MAC.Item(0)
                        Return User_X
                    End If
                    For INT_LISTCYOCLE2 = User_X.Autorize.IP_MAC.Count - 1 To 1 Step -1
                        If User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.LoginIntHash = NameHash Then
                            UserIndex = INT_LISTCYOCLE
                            LoginNumber = INT_LISTCYOCLE2
                            IPobj = User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2)
                            Return User_X

                        End If
                    Next

                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up a login hash in a caller-supplied list in two sweeps. The first considers only
    ''' users whose Billing.Connected is True, and the second only those where it is False, so a
    ''' connected user wins over a disconnected one sharing the login.
    ''' </summary>
    Friend Function FindUSRindex2Ii(Name As String, MyUsers As List(Of User), Optional SkipArchived As Boolean = False, Optional StartPos As Integer = 0, Optional ByRef LoginNumber As Integer = -1, Optional ByRef UserIndex As Integer = -1) As User
        Try
            If MyParams.UniqueAndArchive = True Then SkipArchived = False
            Dim NameHash = Name.GetHashCode
            Dim Try_With_Conn As Byte = 0
            Dim Conn = True
Retry_With_Conn:
            ' Example: if users 2 and 7 both carry the login and only user 2 is connected, the
            ' first sweep returns user 2, even though the scan starts at 7.
            For INT_LISTCYOCICLE_2 As Integer = MyUsers.Count - 1 To 0 Step -1
                Dim User_X As User = MyUsers.Item(INT_LISTCYOCICLE_2)
                If Not IsNothing(User_X) Then
                    If User_X.Billing.Connected = Conn Then
                        If (SkipArchived And User_X.Billing.Tarif.Archive) Then Continue For
                        If User_X.Autorize.LoginIntHash = NameHash Then
                            UserIndex = INT_LISTCYOCICLE_2
                            LoginNumber = 0
                            Return User_X
                        End If
                        For INT_LISTCYOCLE2 = User_X.Autorize.IP_MAC.Count - 1 To 1 Step -1
                            If User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.LoginIntHash = NameHash Then
                                UserIndex = INT_LISTCYOCICLE_2
                                LoginNumber = INT_LISTCYOCLE2
                                Return User_X
                            End If
                        Next
                    End If
                End If
            Next
            ' Try_With_Conn counts completed sweeps. After the first sweep, Conn flips to False
            ' and the loop runs once more.
            Try_With_Conn = CByte(Try_With_Conn + 1)
            If Try_With_Conn < 2 Then
                Conn = False
                GoTo Retry_With_Conn
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Searches RemovedUsers directly, ignoring case, by primary or additional login. With TikInd
    ''' above -1, only users linked to that router index through LinkedToTik2 are considered.
    ''' </summary>
    Friend Function FindRemovedUSRindex2(Name As String, Optional TikInd As Integer = -1) As User
        Try
            Dim uName = Name.ToUpper

            For INT_LISTCYOCLE As Integer = RemovedUsers.Count - 1 To 0 Step -1
                Dim User_X As User = RemovedUsers.Item(INT_LISTCYOCLE)
                If Not IsNothing(User_X) Then
                    If TikInd > -1 Then
                        If User_X.Billing.LinkedToTik2(TikInd, False) = True Then
                            Dim LoginList As New List(Of String)
                            LoginList.Add(User_X.Autorize.LoginUP)
                            Dim Login_In_Lst As Int32
                            ' This branch adds additional logins from the last IP_MAC entry down,
                            ' including empty ones; only membership matters, since no index is
                            ' returned.
                            For INT_LISTCYOCLE2 = User_X.Autorize.IP_MAC.Count - 1 To 1 Step -1
                                LoginList.Add(User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP)
                            Next
                            Login_In_Lst = LoginList.IndexOf(uName)

                            If Login_In_Lst > -1 Then
                                Return User_X
                            End If

                        End If
                    Else
                        Dim LoginList As New List(Of String)
                        LoginList.Add(User_X.Autorize.LoginUP)
                        Dim Login_In_Lst As Int32
                        For INT_LISTCYOCLE2 = 1 To User_X.Autorize.IP_MAC.Count - 1
                            LoginList.Add(User_X.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.LoginUP)
                        Next
                        Login_In_Lst = LoginList.IndexOf(uName)

                        If Login_In_Lst > -1 Then
                            Return User_X
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns where Login appears among Usr's logins, compared exactly: 0 for the primary login, n
    ''' for the additional login on IP_MAC entry n, or -1 if absent.
    ''' </summary>
    Friend Function FindUSRindex2_2(Usr As User, Login As String) As Integer

        Try
            Dim LoginList As New List(Of String)
            LoginList.Add(Usr.Autorize.Login)
            For INT_LISTCYOCLE2 = 1 To Usr.Autorize.IP_MAC.Count - 1
                If Usr.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.Login.Length > 0 Then
                    LoginList.Add(Usr.Autorize.IP_MAC.Item(INT_LISTCYOCLE2).AdditionalCrendential.Login)
                Else
                    ' An empty additional login still takes a slot, filled with a fixed literal,
                    ' so list positions keep matching IP_MAC indices. For example, with "" at
                    ' entry 1 and "x" at entry 2, "x" yields 2.
                    LoginList.Add("923jofc092jrdfm9243fm24msi4fd")
                End If
            Next
            Return LoginList.IndexOf(Login)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Returns the index of the client service with the given GUID, or -1 when none matches.
    ''' MyParams.ClientServices is scanned from the end, so the last duplicate wins.
    ''' </summary>
    Friend Function FindServiceIndexFromGUID2(GUID As Int64) As Integer

        Try
            For INT_LISTCYOCLE As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim ServiceObj As Settings.CustomServiceInfo = MyParams.ClientServices.Item(INT_LISTCYOCLE)
                If Not IsNothing(ServiceObj) Then
                    If ServiceObj.GUID = GUID Then
                        Return INT_LISTCYOCLE
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

End Module
End Namespace
