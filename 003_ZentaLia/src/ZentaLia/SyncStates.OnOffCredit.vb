' Reconciles a router's firewall address-list entries with the billing users of one connection. A
' first pass walks the fetched entries from the end, removes lines no user owns, aligns the three
' system-address entries with the configured web and server IPs, and records each user's entry
' positions in AdrListsHandle. Later passes read those positions to decide, per user IP, whether
' an on, off, all-users, white, tariff, credit or balance entry needs a Change, Add or Remove
' through AddToActionStack. Raw API sentences gather in AList and go out through ProcessDelayed,
' once at the end or as soon as BreakSyncOneTime is seen set, which clears the flag and returns
' early.
Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Strikes an address found on the router from a pending pair of lists (addresses and their
    ''' comments, kept in step): the first equal address and the comment at its position go.
    ''' </summary>
    Private Shared Sub StrikePending(IPs As List(Of String), Comments As List(Of String), Address As String)
        ' IndexOf compares whole strings, so an address written with a suffix such as "/32" won't
        ' match its bare form, and with no match both lists stay as they are. The two lists must
        ' have equal length, or RemoveAt on Comments can hit the wrong pair or throw.
        Dim Pos = IPs.IndexOf(Address)
        If Pos > -1 Then
            IPs.RemoveAt(Pos)
            Comments.RemoveAt(Pos)
        End If
    End Sub

    ''' <summary>
    ''' AddressLists holds the router's entries as MTRI records and is only read here, so the
    ''' positions stored in AdrListsHandle stay valid through every pass. AdrListsHandle is indexed
    ''' by a user's Ind; being ByRef, a ReDim Preserve made here reaches the caller. Balance actions
    ''' from the first loop and the GUID check after it go to ParentMTikObject, and all other
    ''' delayed actions go to Back_MT_Controller.Parent.
    ''' </summary>
    Public Sub CheckAddressList_OnOffCredit(ByVal MyTik As MikroTik, ByRef AddressLists As List(Of MTRI), ByRef AdrListsHandle As List(Of Long)(), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User), ByVal ParentMTikObject As MikroTikObjects)
        ' With NO_ADDRESS_LISTS set the method returns before anything is queued or flushed.
        If NO_ADDRESS_LISTS Then Exit Sub
        ' Each StringBuilder holds one complete API sentence: the command word, its attribute
        ' words and a trailing Chr(0). Nothing is sent while building; ProcessDelayed receives the
        ' whole list.
        Dim AList As New List(Of System.Text.StringBuilder)
        ' Each IP list and its comment list grow together in the per-user pass and are struck
        ' together by StrikePending, so index i of one always belongs to index i of the other.
        ' Whatever survives the tariff passes is treated as an entry the router lacks and gets an
        ' Add.
        Dim All_Users_IPs As New List(Of String)
        Dim All_Users_Comments As New List(Of String)
        Dim Tarift_Off_Users_IPs As New List(Of String)
        Dim Tarift_Off_Users_Comments As New List(Of String)
        Dim Tarift_Credit_Users_IPs As New List(Of String)
        Dim Tarift_Credit_Users_Comments As New List(Of String)
        ' Collects router entry IDs, as text, from tariff-on, tariff-off and credit lines that
        ' should go; a remove is sent for each one near the end.
        Dim DropAllDropedIPs As New List(Of String)
        ' Networks that current user IPs fall into; an all-drop entry whose network isn't in here
        ' is removed at the end, unless its comment starts with "Server".
        Dim All_DropedLANsHalf As New List(Of Long)
        ' Networks already on the router's all-drop list or queued for adding this cycle, so each
        ' network is added at most once per run; the final contents also replace
        ' MyConnection.DropLans.
        Dim AllDropAdrListIPHalfCalc As New List(Of Long)

        '--------------------------------------------------

        Dim PD_Cntr As Integer = -1
        Dim SystemIPs As New List(Of String)
        ' Index 0 stands for WEB_CapIP, 1 for WEB_CapIP2 and 2 for Server_IP. A flag turns true
        ' only when the address is configured, is held by no user and, for 1 and 2, is not already
        ' in SystemIPs. A true flag lets the matching system entries be set or added for that
        ' address.
        Dim SystemIPAdrLStarus As New List(Of Boolean) From {False, False, False}
        '--------------------1 - If Web IP Exists Check 
        If (MyParams.WEB_CapIP.Length > 6 And MyParams.WEB_CapIP.Length < 16) Then
            SystemIPs.Add(MyParams.WEB_CapIP)
            If FindUserFromIP2I(ConvertIPtoINT(MyParams.WEB_CapIP), MyConnection, 0, False) < 0 Then SystemIPAdrLStarus(0) = True
        End If
        '--------------------2 - If Web IP2 Exists Check
        If (MyParams.WEB_CapIP2.Length > 6 And MyParams.WEB_CapIP2.Length < 16) Then
            ' The second web IP and the server IP are added only when unclaimed and not yet
            ' listed, so an address equal to WEB_CapIP leaves flag 1 or 2 false and produces no
            ' second system entry.
            If FindUserFromIP2I(ConvertIPtoINT(MyParams.WEB_CapIP2), MyConnection, 0, False) < 0 And SystemIPs.IndexOf(MyParams.WEB_CapIP2) < 0 Then
                SystemIPAdrLStarus(1) = True
                SystemIPs.Add(MyParams.WEB_CapIP2)
            End If
        End If
        '--------------------3 - If Server IP Exists Check
        If (MyParams.Server_IP.Length > 6 And MyParams.Server_IP.Length < 16) Then
            If FindUserFromIP2I(ConvertIPtoINT(MyParams.Server_IP), MyConnection, 0, False) < 0 And SystemIPs.IndexOf(MyParams.Server_IP) < 0 Then
                SystemIPAdrLStarus(2) = True
                SystemIPs.Add(MyParams.Server_IP)
            End If
        End If

        '--------------------71 - Check If Client On Server IP
        Dim PD_CommentSAHH As Integer = "SERVER".GetHashCode
        Dim PD_CommentSAHH1 As Integer = "Server1".GetHashCode
        Dim PD_CommentSAHH2 As Integer = "Server2".GetHashCode
        Dim PD_CommentSAHH3 As Integer = "Server3".GetHashCode

        Try
            ' Slots for router IDs of the system entries found in the first pass: 1 and 2 hold
            ' Server1 in the all-users and all-drop lists, 3 and 4 hold Server2, 5 and 6 hold
            ' Server3. An empty slot later means the entry was not found and may be added.
            Dim AllLANsIDs As String = ""
            Dim AllLANsIDs2 As String = ""
            Dim AllLANsIDs3 As String = ""
            Dim AllLANsIDs4 As String = ""
            Dim AllLANsIDs5 As String = ""
            Dim AllLANsIDs6 As String = ""

            ' A user IP record equal to any system address gets its IP text blanked and the change
            ' logged. The record is removed from the user's list and disposed only when the
            ' returned index is above zero, so at index zero an empty record stays in place.
            For Each MyIP In SystemIPs
                Dim PD_TempUserInfoSys As Settings.IP_MAC_Info = Nothing
                Dim PD_TempUserIndexSys As Integer = -1
                Dim PD_FindUserFromIPBySyst = FindUserFromIP3(ConvertIPtoINT(MyIP), 0, False, -1, PD_TempUserInfoSys, UsersOnThisTik, PD_TempUserIndexSys)
                If Not IsNothing(PD_TempUserInfoSys) Then
                    If PD_TempUserInfoSys._IP.Length > 0 Then
                        WriteToLog("IP " & PD_TempUserInfoSys.IP & " у клиента " & PD_FindUserFromIPBySyst.Autorize.Client & " удалён, т.к. является адресом сервера.", False)
                        PD_TempUserInfoSys.IP = ""
                        PD_TempUserInfoSys._IP = ""
                        If PD_TempUserIndexSys > 0 Then
                            PD_FindUserFromIPBySyst.Autorize.IP_MAC.Remove(PD_TempUserInfoSys)
                            PD_TempUserInfoSys.Dispose(0, False, False, True)
                        End If
                    End If
                End If
            Next
            Dim AllLANsHandleAllUsers As New List(Of Long)
            ' Walks from the last entry down. AddressLists isn't changed in this loop, so xid is a
            ' stable position that later passes use to read the same MTRI back.
            For xid = AddressLists.Count - 1 To 0 Step -1
                ' Each entry has its own Try, so a bad line is logged as #23 and the walk goes on
                ' with the next one.
                Try
                    Dim CurrentLine As MTRI = AddressLists(xid)
                    Dim User_IND As Integer = -1
                    Dim CurrentUser As User = Nothing
                    '-------------------------------------------------------------------------------

                    If CurrentLine.MTRI_Type = AdrListType.BalanceAdrListID Then
                        Dim InternalInfo As Settings.IP_MAC_Info = Nothing
                        Dim LanID = CurrentLine.address2
                        ' GetStartIndex must yield at least two elements, with element 1 not
                        ' negative, for the comment to count; element 0 becomes the line index for
                        ' the lookup. A nonzero address2 means a single numeric IP and uses
                        ' FindUserFromIP3; zero falls back to the range lookup on the textual
                        ' address. Failing either test sends the entry to removal.
                        Dim LineID = GetStartIndex(CurrentLine.Comment)
                        If LineID.Length > 1 Then
                            Dim LineID_L = LineID(1)
                            Dim LineIndex = CInt(LineID(0))
                            If LineID_L > -1 Then
                                If LanID <> 0 Then
                                    CurrentUser = FindUserFromIP3(LanID, LineIndex, False, -1, InternalInfo, UsersOnThisTik, -1)
                                Else
                                    CurrentUser = FindUserFromIP3withRanger(CurrentLine.address, LineIndex, False, -1, InternalInfo, UsersOnThisTik, -1)
                                End If
                            Else
                                WriteToLog("[DBG] Balance Remove: " + JsonConversionExtensions.GetStackTrace(), False)
                                GoTo BalanceRemoveClient
                            End If
                        Else
                            WriteToLog("[DBG] Ballance wrong comment = " + CurrentLine.Comment, False)
                            GoTo BalanceRemoveClient
                        End If

                        ' A matched user that has a balance interface gets this entry's ID stored
                        ' on its IP record, a Change queued, and the record's GUID noted so the
                        ' later balance check won't queue an Add for it. A match without a balance
                        ' interface leaves the entry untouched.
                        If Not IsNothing(CurrentUser) Then
                            If Not IsNothing(InternalInfo) Then
                                If CurrentUser.Billing.LanFromBallance.Length > 0 Then
                                    InternalInfo.SetLanBallanceID(CurrentLine.ID, MyConnection.GUID)
                                    Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, InternalInfo, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(DelayedInfo, ParentMTikObject)
                                    AllLANsHandleAllUsers.Add(InternalInfo.GUID)
                                End If
                            End If
                        Else
                            WriteToLog("[DBG] Balance Remove: " + JsonConversionExtensions.GetStackTrace(), False)
                            '-----------------------------------------------
BalanceRemoveClient:
                            Dim sbs As New System.Text.StringBuilder
                            sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                            ' "=numbers=" picks the entry by its router ID; the Chr(0) after the
                            ' last word ends the sentence as the router API's zero-length
                            ' terminator.
                            sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))
                            AList.Add(sbs)
                        End If

                        '-------------------------------------------------------------------------------
                    ElseIf CurrentLine.MTRI_Type <> AdrListType.Def And CurrentLine.MTRI_Type <> AdrListType.NONE Then

                        '-------------------------------------------------------------------------------
                        '-----------------------FIX FOR WEB-IP On ALL_USERS
                        If CurrentLine.MTRI_Type = AdrListType.OnUsrAdrList Then
                            If CurrentLine.CommentIntHash = PD_CommentSAHH Then
                                Dim Web0IP32Pos = SystemIPs.IndexOf(CurrentLine.address.Replace("/32", ""))
                                If Web0IP32Pos < 0 Then


                                    Dim sbs As New System.Text.StringBuilder
                                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                    sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))

                                    AList.Add(sbs)
                                Else
                                    GoTo SkipSrcLine
                                End If
                            End If
                        End If
                        '-----------------------FIX FOR WEB-IP On ALL_USERS
                        '-------------------------------------------------------------------------------
                        Dim aa = CurrentLine.address2
                        ' Element 1 not negative marks a usable index; element 0 is the line
                        ' index, with the same address2 or range split as for balance lines.
                        Dim sds = GetStartIndex(CurrentLine.Comment)
                        Dim iin = sds(1)
                        Dim Line_ind = CInt(sds(0))
                        If iin > -1 Then
                            If aa <> 0 Then
                                Dim ClientBaby As User = FindUserFromIP3(aa, Line_ind, False, -1, Nothing, UsersOnThisTik, -1)
                                CurrentUser = ClientBaby
                            Else
                                Dim PD_Find = FindUserFromIP3withRanger(CurrentLine.address, Line_ind, False, -1, Nothing, UsersOnThisTik, -1)
                                CurrentUser = PD_Find
                            End If
                        Else

                            ' A line without a usable index is kept for server handling only when
                            ' its comment starts with "Server"; with CurrentUser still Nothing it
                            ' reaches the retry lookup and then the Server1 to Server3 checks.
                            If Not CurrentLine.Comment.StartsWith("Server") Then GoTo BalanceRemoveClient
                        End If

                        If Not IsNothing(CurrentUser) Then
                            User_IND = CurrentUser.Ind
                        End If

                        ' A second lookup by address2 with index 0 gives the line another chance
                        ' when the indexed lookup found nobody. A hit there takes the empty
                        ' branch, so the line is neither indexed nor removed this cycle.
                        If IsNothing(CurrentUser) Then
                            Dim PD_TempUserInfo2c As Settings.IP_MAC_Info = Nothing
                            CurrentUser = FindUserFromIP3(CurrentLine.address2, 0, False, -1, PD_TempUserInfo2c, UsersOnThisTik, -1)
                            If Not IsNothing(CurrentUser) Then
                            Else

                                ' Only all-users and all-drop lines can be system entries; an
                                ' ownerless line of any other list is removed.
                                If CurrentLine.MTRI_Type = AdrListType.AllUsrAdrList Or CurrentLine.MTRI_Type = AdrListType.AllDrop Then
ServerAdrListLine:
                                    ' For a Server1 line, a usable WEB_CapIP stores the line's ID
                                    ' in slot 1 or 2 according to the list. If the line's address
                                    ' differs, the entry is rewritten in place when flag 0 allows,
                                    ' else removed. If WEB_CapIP gives zero, the line is removed.
                                    ' Example: WEB_CapIP moved to a new address that no user
                                    ' holds: address2 differs, flag 0 is true, so a set rewrites
                                    ' address and comment.
                                    If CurrentLine.CommentIntHash = PD_CommentSAHH1 Then
                                        Dim ServerCapIP1 = ConvertIPtoINT(MyParams.WEB_CapIP)
                                        If ServerCapIP1 <> 0 Then
                                            If CurrentLine.MTRI_Type = AdrListType.AllUsrAdrList Then
                                                AllLANsIDs = CurrentLine.ID
                                            Else
                                                AllLANsIDs2 = CurrentLine.ID
                                            End If
                                            If CurrentLine.address2 <> ServerCapIP1 Then
                                                If SystemIPAdrLStarus(0) = True Then
                                                    Dim sbs As New System.Text.StringBuilder
                                                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                                    sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID))
                                                    sbs.Append(ReturnWithLen("=comment=Server1"))
                                                    sbs.Append(ReturnWithLen("=address=" & MyParams.WEB_CapIP) & Chr(0))
                                                    AList.Add(sbs)
                                                Else
                                                    GoTo RemoveLine
                                                End If
                                            End If
                                        Else
                                            Dim sbs As New System.Text.StringBuilder
                                            sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                            sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))
                                            AList.Add(sbs)
                                        End If
                                    ElseIf CurrentLine.CommentIntHash = PD_CommentSAHH2 Then
                                        Dim ServerCapIP2 = ConvertIPtoINT(MyParams.WEB_CapIP2)
                                        If ServerCapIP2 <> 0 Then
                                            If CurrentLine.MTRI_Type = AdrListType.AllUsrAdrList Then
                                                AllLANsIDs3 = CurrentLine.ID
                                            Else
                                                AllLANsIDs4 = CurrentLine.ID
                                            End If
                                            If CurrentLine.address2 <> ServerCapIP2 Then
                                                If SystemIPAdrLStarus(1) = True Then
                                                    Dim sbs As New System.Text.StringBuilder
                                                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                                    sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID))
                                                    sbs.Append(ReturnWithLen("=comment=Server2"))
                                                    sbs.Append(ReturnWithLen("=address=" & MyParams.WEB_CapIP2) & Chr(0))
                                                    AList.Add(sbs)
                                                Else
                                                    GoTo RemoveLine
                                                End If
                                            End If
                                        Else
                                            Dim sbs As New System.Text.StringBuilder
                                            sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                            sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))
                                            AList.Add(sbs)
                                        End If
                                    ElseIf CurrentLine.CommentIntHash = PD_CommentSAHH3 Then
                                        Dim ServerCapIP3 = ConvertIPtoINT(MyParams.Server_IP)
                                        If ServerCapIP3 <> 0 Then
                                            If CurrentLine.MTRI_Type = AdrListType.AllUsrAdrList Then
                                                AllLANsIDs5 = CurrentLine.ID
                                            Else
                                                AllLANsIDs6 = CurrentLine.ID
                                            End If
                                            If CurrentLine.address2 <> ServerCapIP3 Then
                                                If SystemIPAdrLStarus(2) = True Then
                                                    Dim sbs As New System.Text.StringBuilder
                                                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                                    sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID))
                                                    sbs.Append(ReturnWithLen("=comment=Server3"))
                                                    sbs.Append(ReturnWithLen("=address=" & MyParams.Server_IP) & Chr(0))
                                                    AList.Add(sbs)
                                                Else
                                                    GoTo RemoveLine
                                                End If
                                            End If
                                        Else
                                            Dim sbs As New System.Text.StringBuilder
                                            sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                            sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))
                                            AList.Add(sbs)
                                        End If
                                    Else
                                        ' A line whose comment hash matches none of the three
                                        ' server tags is removed.
                                        GoTo RemoveLine
                                    End If
                                Else
                                    '-----------------------------------------------
RemoveLine:

                                    Dim sbs As New System.Text.StringBuilder
                                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                    sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))

                                    AList.Add(sbs)


                                    '-----------------------------------------------
                                End If
                            End If
                        Else
#Disable Warning BC42016 ' Преобразование "Integer" в "Long".
                            ' Grows the handle array so User_IND is a valid index; Preserve keeps
                            ' the lists already gathered for other users.
                            If AdrListsHandle.Length <= User_IND Then ReDim Preserve AdrListsHandle(User_IND)
#Enable Warning BC42016 ' Преобразование "Integer" в "Long".
                            If IsNothing(AdrListsHandle(User_IND)) Then AdrListsHandle(User_IND) = New List(Of Long)
                            ' Each entry position is stored once per owner; later passes read
                            ' AddressLists at these positions to find the user's lines without
                            ' scanning every entry.
                            If AdrListsHandle(User_IND).IndexOf(xid) < 0 Then AdrListsHandle(User_IND).Add(xid)
                            If AdrListsHandle(User_IND).IndexOf(xid) < -1 Then AdrListsHandle(User_IND).Add(xid)

                            '-----------------------------------------------
                            Dim MyLocalComment = GetComment(CurrentUser, False)
                            Dim cc1 = (CurrentLine.Comment <> MyLocalComment)
                            If cc1 Then If CurrentLine.CommentEncodeProblem Then cc1 = False

                            If cc1 Then

                                Dim sbs As New System.Text.StringBuilder
                                sbs.Append(ReturnWithLen("/ip/firewall/address-list/set"))
                                sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID))

                                sbs.Append(ReturnWithLen("=comment=" & MyLocalComment) & Chr(0))

                                AList.Add(sbs)
                            End If

                            '-----------------------------------------------

                        End If

                        '-------------------------------------------------------------------------------
                    Else
                        If CurrentLine.MTRI_Type = AdrListType.AllDrop Then

                            Dim addr1 As Integer = InStrRev(CurrentLine.address, "/", , CompareMethod.Binary) - 1
                            If addr1 > 0 Then
                                Dim ipnew = Mid(CurrentLine.address, 1, addr1)
                                AllDropAdrListIPHalfCalc.Add(ConvertIPtoINT2(ipnew))

                                If CurrentLine.Comment.StartsWith("Server") Then GoTo ServerAdrListLine
                            Else
                                '-----------------------------------------------


                                Dim sbs As New System.Text.StringBuilder
                                sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))
                                AList.Add(sbs)

                            End If


                        End If
                    End If

SkipSrcLine:
                Catch ex As Exception
                    ErrorToLog(ex, "#23", True, False, False)
                End Try
                ' When BreakSyncOneTime is set, the flag is cleared, the commands queued so far
                ' are sent, and the method returns, skipping every later pass for this cycle. The
                ' same check follows each step of the later loops.
                If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
            Next

            ' Only with UseOutBalance on: each IP of a user with a balance interface is matched
            ' against the GUIDs noted in the first loop. A miss clears the stored ID and queues an
            ' Add; a hit removes one occurrence, so each noted GUID answers for one IP record
            ' only.
            If MyConnection.UseOutBalance Then
                For xid = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim scrUser As User = tmp_UsersArray(xid)
                    If scrUser.Billing.LanFromBallance.Length > 0 Then
                        For zzz1 = scrUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim scrIPMAC As Settings.IP_MAC_Info = scrUser.Autorize.IP_MAC(zzz1)
                            Dim posid = AllLANsHandleAllUsers.IndexOf(scrIPMAC.GUID)

                            If posid <= -1 Then
                                scrIPMAC.SetLanBallanceID("", MyConnection.GUID)
                                Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, scrIPMAC, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(DelayedInfo, ParentMTikObject)
                            Else
                                AllLANsHandleAllUsers.RemoveAt(posid)
                            End If

                        Next
                    End If

                Next
            End If

            Dim BreakThisNow As Boolean = False
            ' A zero from ConvertIPtoINT is treated throughout as no usable address.
            Dim CalcWebIP = ConvertIPtoINT(MyParams.WEB_CapIP)

            ' Settles the six system entries from the slots filled in the first pass: a found
            ' entry is removed when its address is no longer usable, and a missing one is added
            ' when its flag is true. The whole block is skipped when NO_SYSTEM_ADRDRESS_LISTS is
            ' set.
            If NO_SYSTEM_ADRDRESS_LISTS = False Then
                '------------------START CHECK SystemIPs--------------------------------------
                If AllLANsIDs.Length > 0 Then


                    If CalcWebIP = 0 Then

                        Dim sbs As New System.Text.StringBuilder
                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                        sbs.Append(ReturnWithLen("=numbers=" & AllLANsIDs) & Chr(0))
                        AList.Add(sbs)

                    Else
                        BreakThisNow = True
                    End If
                ElseIf (CalcWebIP <> 0 And SystemIPAdrLStarus(0) = True) Then

                    Dim sbs As New System.Text.StringBuilder
                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                    sbs.Append(ReturnWithLen("=list=MikroBill_All_Users"))
                    sbs.Append(ReturnWithLen("=comment=" & "Server1"))

                    sbs.Append(ReturnWithLen("=address=" & MyParams.WEB_CapIP) & Chr(0))

                    AList.Add(sbs)
                    BreakThisNow = True
                End If

                Dim BreakThisNow1 As Boolean = False
                ' The all-drop Server1 entry is removed when WEB_CapIP is unusable or
                ' AutoLogonIfIPMatch is on, and added only when both are false and flag 0 is true.
                ' BreakThisNow1 marks that a Server1 all-drop entry stays or was queued.
                If AllLANsIDs2.Length > 0 Then
                    If CalcWebIP = 0 Or MyParams.AutoLogonIfIPMatch Then

                        Dim sbs As New System.Text.StringBuilder
                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                        sbs.Append(ReturnWithLen("=numbers=" & AllLANsIDs2) & Chr(0))
                        AList.Add(sbs)

                    Else
                        BreakThisNow1 = True
                    End If
                ElseIf (CalcWebIP <> 0 And MyParams.AutoLogonIfIPMatch = False) And SystemIPAdrLStarus(0) = True Then
                    Dim sbs As New System.Text.StringBuilder

                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                    sbs.Append(ReturnWithLen("=list=MikroBill_All_Drop"))
                    sbs.Append(ReturnWithLen("=comment=" & "Server1"))

                    sbs.Append(ReturnWithLen("=address=" & MyParams.WEB_CapIP) & Chr(0))

                    AList.Add(sbs)
                    BreakThisNow1 = True
                End If


                Dim CalcWebIP2 = ConvertIPtoINT(MyParams.WEB_CapIP2)
                If AllLANsIDs3.Length > 0 Then
                    If CalcWebIP2 = 0 Or MyParams.AutoLogonIfIPMatch = True Then
                        Dim sbs As New System.Text.StringBuilder
                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                        sbs.Append(ReturnWithLen("=numbers=" & AllLANsIDs3) & Chr(0))
                        AList.Add(sbs)
                    End If
                ElseIf (CalcWebIP2 <> 0 And MyParams.AutoLogonIfIPMatch = False) Then
                    If CalcWebIP = CalcWebIP2 Then
                        If BreakThisNow = True Then GoTo SKIP_WEB_IP2_ALLUSERS
                    End If
                    If SystemIPAdrLStarus(1) = True Then
                        Dim sbs As New System.Text.StringBuilder

                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                        sbs.Append(ReturnWithLen("=list=MikroBill_All_Users"))
                        sbs.Append(ReturnWithLen("=comment=" & "Server2"))

                        sbs.Append(ReturnWithLen("=address=" & MyParams.WEB_CapIP2) & Chr(0))

                        AList.Add(sbs)
                    End If
SKIP_WEB_IP2_ALLUSERS:
                End If
                ' The Server2 all-drop entry is removed when WEB_CapIP2 is unusable or flag 1 is
                ' false. It is added only for a second web IP different from the first, when no
                ' Server1 all-drop entry stays, flag 1 is true and AutoLogonIfIPMatch is off.
                If AllLANsIDs4.Length > 0 Then
                    If CalcWebIP2 = 0 Or SystemIPAdrLStarus(1) = False Then
                        Dim sbs As New System.Text.StringBuilder
                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                        sbs.Append(ReturnWithLen("=numbers=" & AllLANsIDs4) & Chr(0))
                        AList.Add(sbs)
                    End If
                ElseIf (CalcWebIP2 <> 0) Then
                    If CalcWebIP <> CalcWebIP2 Then
                        If BreakThisNow1 = False Then
                            If SystemIPAdrLStarus(1) = True And MyParams.AutoLogonIfIPMatch = False Then
                                Dim sbs As New System.Text.StringBuilder

                                sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                                sbs.Append(ReturnWithLen("=list=MikroBill_All_Drop"))
                                sbs.Append(ReturnWithLen("=comment=" & "Server2"))

                                sbs.Append(ReturnWithLen("=address=" & MyParams.WEB_CapIP2) & Chr(0))

                                AList.Add(sbs)
                            End If
                        End If
                    End If

                End If
                Dim CalcWebIP3 = ConvertIPtoINT(MyParams.Server_IP)
                ' The Server3 all-users entry is removed only when Server_IP is unusable, whatever
                ' AutoLogonIfIPMatch says; a missing one is added when flag 2 is true.
                If AllLANsIDs5.Length > 0 Then
                    If CalcWebIP3 = 0 Then
                        Dim sbs As New System.Text.StringBuilder
                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                        sbs.Append(ReturnWithLen("=numbers=" & AllLANsIDs5) & Chr(0))
                        AList.Add(sbs)
                    End If
                Else
                    If CalcWebIP3 <> 0 Then
                        If SystemIPAdrLStarus(2) = True Then
                            Dim sbs As New System.Text.StringBuilder

                            sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                            sbs.Append(ReturnWithLen("=list=MikroBill_All_Users"))
                            sbs.Append(ReturnWithLen("=comment=" & "Server3"))

                            sbs.Append(ReturnWithLen("=address=" & MyParams.Server_IP) & Chr(0))

                            AList.Add(sbs)
                        End If
                    End If

                End If

                ' The Server3 all-drop entry follows the Server1 drop rules, and is also removed
                ' when flag 2 is false.
                If AllLANsIDs6.Length > 0 Then
                    If CalcWebIP3 = 0 Or MyParams.AutoLogonIfIPMatch = True Or SystemIPAdrLStarus(2) = False Then
                        Dim sbs As New System.Text.StringBuilder
                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                        sbs.Append(ReturnWithLen("=numbers=" & AllLANsIDs6) & Chr(0))
                        AList.Add(sbs)
                    End If
                Else
                    If (CalcWebIP3 <> 0 And MyParams.AutoLogonIfIPMatch = False) Then

                        If SystemIPAdrLStarus(2) = True Then
                            Dim sbs As New System.Text.StringBuilder

                            sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                            sbs.Append(ReturnWithLen("=list=MikroBill_All_Drop"))
                            sbs.Append(ReturnWithLen("=comment=" & "Server3"))

                            sbs.Append(ReturnWithLen("=address=" & MyParams.Server_IP) & Chr(0))

                            AList.Add(sbs)
                            BreakThisNow1 = True
                        End If

                    End If


                End If
            End If

            ' Has its own Try, so a failure in the balance-interface pass is logged as #22 and the
            ' per-user pass still runs.
            Try
                If MyConnection.UseOutBalance Then
                    For VXIDU = UsersOnThisTik.Count - 1 To 0 Step -1
                        Dim LocalUser As User = UsersOnThisTik(VXIDU)
                        If LocalUser.Billing.LanFromBallance.Length > 0 Then

                            Dim localBallanceFound As Boolean = False
                            ' Scans the connection's balance interfaces for a WAN one whose
                            ' InterfaceNameUP equals the user's balance interface name
                            ' upper-cased; the first hit ends the scan.
                            For BX1 = MyConnection.InterfaceBallance.Count - 1 To 0 Step -1
                                Dim LocalMyConnectionInterface = MyConnection.InterfaceBallance(BX1)
                                If LocalMyConnectionInterface.IsWAN = True Then
                                    If LocalMyConnectionInterface.InterfaceNameUP = LocalUser.Billing.LanFromBallance.ToUpper Then
                                        localBallanceFound = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If localBallanceFound = False Then
                                ' A user whose group has InfineteAdrList set keeps its balance
                                ' interface name and entries even when no WAN interface matches.
                                If LocalUser.Billing.Group.InfineteAdrList = True Then GoTo LocalUserContinueLoop
                                ' The interface is cleared, and each IP that still has a balance
                                ' ID on this connection gets a removal queued.
                                LocalUser.Billing.LanFromBallance = ""
                                For IPLIST = LocalUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim IndividIP As Settings.IP_MAC_Info = LocalUser.Autorize.IP_MAC(IPLIST)
                                    Dim ProbableAdressListDelete As String = IndividIP.GetLanBallanceID(MyConnection.GUID)
                                    If Not String.IsNullOrEmpty(ProbableAdressListDelete) Then
                                        Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IndividIP, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                        AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                    End If
                                Next
                            Else

                                ' With the interface present, each IP with no stored balance ID on
                                ' this connection gets an Add; IPs that already have one were
                                ' handled by the Change logic of the first loop.
                                For IPLIST = LocalUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim IndividIP As Settings.IP_MAC_Info = LocalUser.Autorize.IP_MAC(IPLIST)
                                    Dim ProbableADListADD As String = IndividIP.GetLanBallanceID(MyConnection.GUID)
                                    If String.IsNullOrEmpty(ProbableADListADD) Then
                                        Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IndividIP, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                        AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                    End If
                                Next
                            End If

                        End If
LocalUserContinueLoop:
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex, "#22", True, False, False)
            End Try


            ' Main per-user pass, from the last user down. Each IP of the user is checked list by
            ' list against the entry positions collected in AdrListsHandle, and the pending pairs
            ' for the tariff passes are filled.
            For XID = UsersOnThisTik.Count - 1 To 0 Step -1
                Try
                    Dim CurrentUser As User = UsersOnThisTik(XID)
                    Dim LIND = CurrentUser.Ind

                    ' A negative Ind means no handle slot, so the user is skipped; the jump lands
                    ' on the break check, which still runs.
                    If LIND < 0 Then GoTo SKIP_LINE1
                    '-----------------------------------------
                    If IsNothing(AdrListsHandle(LIND)) Then AdrListsHandle(LIND) = New List(Of Long)
                    PD_Cntr += 1
                    '----------------------------------
                    Dim MainLocalComment = GetComment(CurrentUser, False)

                    For XID2 = CurrentUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IPMAC As Settings.IP_MAC_Info = CurrentUser.Autorize.IP_MAC(XID2)
                        Dim CreateForTarif_OFF As Boolean = False
                        Dim CreateForTarif_OFF_Disabled As Boolean = False
                        ' IPs shorter than seven characters, such as those blanked for holding a
                        ' system address, are skipped.
                        If IPMAC.IP.Length < 7 Then Continue For
                        ' Only users with a tariff name enter the pending pairs; each such IP goes
                        ' to both the all-users pair, struck by tariff-on entries, and the
                        ' tariff-off pair, with the same comment.
                        If CurrentUser.Billing.Tarif.Name.Length > 0 Then
                            All_Users_IPs.Add(IPMAC.IP)
                            All_Users_Comments.Add(MainLocalComment)
                            Tarift_Off_Users_IPs.Add(IPMAC.IP)
                            Tarift_Off_Users_Comments.Add(MainLocalComment)
                            If CurrentUser.Billing.StatusON Then
                                ' Credit window, with both sides rounded to two places away from
                                ' zero. Example: BlockMoneySize 0 and MyCredit 100. Money 0.004
                                ' rounds to 0.00, which is at most 0.00 and above -100.00, so the
                                ' IP joins the credit pair. Money 0.005 rounds to 0.01 and stays
                                ' out; Money -100 fails the strict lower bound.
                                If Math.Round(CDec(CurrentUser.Billing.Money), 2, MidpointRounding.AwayFromZero) <= Math.Round(CDec(MyParams.BlockMoneySize), 2, MidpointRounding.AwayFromZero) And Math.Round(CDec(CurrentUser.Billing.Money), 2, MidpointRounding.AwayFromZero) > Math.Round(CDec(-CurrentUser.Billing.MyCredit), 2, MidpointRounding.AwayFromZero) Then

                                    Tarift_Credit_Users_IPs.Add(IPMAC.IP)
                                    ' The credit comment is "|" plus the user index; the credit
                                    ' pass later feeds it to GetStartIndex and uses element 0 as
                                    ' the line index.
                                    Tarift_Credit_Users_Comments.Add("|" & LIND.ToString)

                                End If
                            Else
                                CreateForTarif_OFF = True
                                CreateForTarif_OFF_Disabled = True
                            End If
                        End If

                        '----------------------------------

                        If CreateForTarif_OFF = True Then
                            ' For a user that is off, the first credit entry on this IP just has
                            ' its ID recorded. For everyone else, including users without a
                            ' tariff, a credit ID still stored gets a Remove queued.
                            For Each x8 As Long In AdrListsHandle(LIND)
                                Dim CurrentLine As MTRI = AddressLists(x8)
                                If CurrentLine.address2 = IPMAC.IP_INT Then
                                    If CurrentLine.MTRI_Type = AdrListType.CreditAdrList Then
                                        IPMAC.SetCreditUsersTariffAdrListID(CurrentLine.ID, MyConnection.GUID)
                                        Exit For
                                    End If
                                End If
                            Next
                        Else
                            '------------------
                            Dim AdrListCredit As String = IPMAC.GetCreditUsersTariffAdrListID(MyConnection.GUID)
                            If AdrListCredit.Length > 0 Then

                                Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")

                                AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                            End If

                        End If


                        ' A tariff-off entry on this IP has its ID recorded, and its Disabled
                        ' value is expected to equal StatusON, so for an active user the entry
                        ' should be disabled. Example: StatusON true with the line enabled
                        ' (Disabled false) queues a Change.
                        For Each x8 As Long In AdrListsHandle(LIND)
                            Dim CurrentLine As MTRI = AddressLists(x8)
                            If CurrentLine.address2 = IPMAC.IP_INT Then
                                If CurrentLine.MTRI_Type = AdrListType.TariffOffAdrList Then
                                    IPMAC.SetTarifOffUsersAdrListID(CurrentLine.ID, MyConnection.GUID)
                                    If CurrentLine.Disabled <> CurrentUser.Billing.StatusON Then
                                        Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                    End If


                                    Exit For
                                End If
                            End If
                        Next
                        '------------------
                        If CurrentUser.Billing.Tarif.Name.Length > 0 Then
                            For Each x8 As Long In AdrListsHandle(LIND)
                                Dim CurrentLine As MTRI = AddressLists(x8)
                                If CurrentLine.address2 = IPMAC.IP_INT Then
                                    If CurrentLine.MTRI_Type = AdrListType.TariffOnAdrList Then
                                        IPMAC.SetTarifUsersAdrListID(CurrentLine.ID, MyConnection.GUID)

                                        Exit For
                                    End If
                                End If
                            Next

                        Else

                            Dim AdrListTarif As String = IPMAC.GetTarifUsersAdrListID(MyConnection.GUID)
                            If AdrListTarif.Length > 0 Then

                                Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")

                                AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)

                            End If
                        End If
                        '------------------

                        For Each x6 As Long In AdrListsHandle(LIND)
                            ' Guards against a stored position past the end of AddressLists.
                            If x6 > AddressLists.Count - 1 Then Continue For

                            Dim CurrentLine As MTRI = AddressLists(x6)
                            If CurrentLine.address2 = IPMAC.IP_INT Then
                                If CurrentLine.MTRI_Type = AdrListType.AllUsrAdrList Then
                                    IPMAC.SetAllUsersAdrListID(CurrentLine.ID, MyConnection.GUID)

                                    Dim CC1 = (CurrentLine.Comment <> MainLocalComment)
                                    If CC1 Then If CurrentLine.CommentEncodeProblem Then CC1 = False

                                    If CC1 Then

                                        IPMAC.SetAllUsersAdrListID(CurrentLine.ID, MyConnection.GUID)
                                        Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                    End If

                                    GoTo SKIP_LINE_ALLADRLIST
                                End If
                            End If

                        Next
                        IPMAC.SetAllUsersAdrListID("", MyConnection.GUID)

                        Dim DelayedInfo2 As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(DelayedInfo2, Back_MT_Controller.Parent)
SKIP_LINE_ALLADRLIST:
                        '------------------------------------------
                        '------------------------------------------

                        For Each x6 As Long In AdrListsHandle(LIND)
                            If x6 > AddressLists.Count - 1 Then Continue For
                            Dim CurrentLine As MTRI = AddressLists(x6)
                            If CurrentLine.address2 = IPMAC.IP_INT Then
                                If CurrentLine.MTRI_Type = AdrListType.WhiteUsrAdrList Then

                                    If Not CheckIsWhiteIP(IPMAC) Then
                                        IPMAC.SetWhiteUsersAdrListID("", MyConnection.GUID)
                                        Dim sbs As New System.Text.StringBuilder
                                        sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                        sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))
                                        AList.Add(sbs)
                                    Else


                                        IPMAC.SetWhiteUsersAdrListID(CurrentLine.ID, MyConnection.GUID)
                                        Dim CC1 = (CurrentLine.Comment <> MainLocalComment)
                                        If CC1 Then If CurrentLine.CommentEncodeProblem Then CC1 = False

                                        If CC1 Then
                                            Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                        End If

                                    End If


                                    GoTo SKIP_LINE_WhiteADRDRESSLIST
                                End If
                            End If
                        Next
                        If CheckIsWhiteIP(IPMAC) Then
                            IPMAC.SetWhiteUsersAdrListID("", MyConnection.GUID)
                            Dim DelayedInfo3 As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                            AddToActionStack(DelayedInfo3, Back_MT_Controller.Parent)

                        End If

SKIP_LINE_WhiteADRDRESSLIST:

                        ' True when this connection's GUID, or the fixed value also checked, is in
                        ' AccidentLinkedGUIDs.
                        Dim PD_IN_MYCONECTIONIDLIST = MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1 Or MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1


                        ' When accident mode, accident speed and the NoAccess speed type all apply
                        ' to this connection, the on-users entry starts from disabled whatever the
                        ' billing state.
                        Dim IsInAccidentShouldNotSetDrop As Boolean = MyParams.UseAccidentMode = True And MyParams.UseAccidentSpeed = True And MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess And PD_IN_MYCONECTIONIDLIST

                        For Each x6 As Long In AdrListsHandle(LIND)
                            If x6 > AddressLists.Count - 1 Then Continue For

                            Dim CurrentLine As MTRI = AddressLists(x6)
                            If CurrentLine.address2 = IPMAC.IP_INT Then
                                If CurrentLine.MTRI_Type = AdrListType.OnUsrAdrList Then

                                    IPMAC.SetOnUsersAdrListID(CurrentLine.ID, MyConnection.GUID)
                                    ' Each later step overrides the one before, so order matters.
                                    ' Example: StatusON false and no friendly access give "yes";
                                    ' AccessWhenBlocked turns it to "no"; with ActivateInAllTiks
                                    ' off and the last activity from another connection's GUID, it
                                    ' ends as "yes" again.
                                    Dim CurrentLineDisabled = If((CurrentUser.Billing.StatusON Or IsFriendlyAccess(CurrentUser)) And Not IsInAccidentShouldNotSetDrop, "no", "yes")
                                    '-------------

                                    If CurrentUser.Billing.Tarif.AccessWhenBlocked = True Then
                                        CurrentLineDisabled = "no"

                                    End If

                                    If MyParams.ActivateInAllTiks = False Then
                                        If CurrentUser.ActiveState.LastActivityFromTikGUID > 0 And CurrentUser.ActiveState.LastActivityFromTikGUID <> MyConnection.GUID Then
                                            CurrentLineDisabled = "yes"
                                        End If

                                    End If

                                    '-------------

                                    Dim DiasbledCommand = (CurrentLineDisabled = "no")
                                    Dim cc2 = (CurrentLine.Comment <> MainLocalComment)
                                    If cc2 Then If CurrentLine.CommentEncodeProblem Then cc2 = False


                                    ' DiasbledCommand is true when the entry should be enabled, so
                                    ' the line's Disabled must equal its negation; a mismatch or a
                                    ' differing comment queues one Change. A found entry skips the
                                    ' Add through the GoTo.
                                    If cc2 Or CurrentLine.Disabled <> Not DiasbledCommand Then

                                        Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                    End If
                                    GoTo SKIP_LINE_ONADDRESSLIST
                                End If
                            End If

                        Next
                        ' No on-users entry matched this IP, so the stored ID is cleared before
                        ' the Add is queued.
                        IPMAC.SetOnUsersAdrListID("", MyConnection.GUID)

                        Dim DelayedInfo5 As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(DelayedInfo5, Back_MT_Controller.Parent)

SKIP_LINE_ONADDRESSLIST:
                        '------------------------------------------


                        If MyConnection.Address_Lists_CreateFor_OFFClients Then

                            For Each x6 As Long In AdrListsHandle(LIND)
                                Dim CurrentLine As MTRI = AddressLists(x6)
                                If CurrentLine.address2 = IPMAC.IP_INT Then
                                    If CurrentLine.MTRI_Type = AdrListType.OffUsrAdrList Then
                                        IPMAC.SetOffUsersAdrListID(CurrentLine.ID, MyConnection.GUID)

                                        Dim ENASBLED = (CurrentUser.Billing.StatusON Or IsFriendlyAccess(CurrentUser))
                                        If CurrentUser.Billing.Tarif.AccessWhenBlocked = True Then
                                            ENASBLED = True
                                        End If

                                        If MyParams.ActivateInAllTiks = False Then
                                            If CurrentUser.ActiveState.LastActivityFromTikGUID > 0 And CurrentUser.ActiveState.LastActivityFromTikGUID <> MyConnection.GUID Then
                                                ENASBLED = True
                                            End If

                                        End If

                                        Dim NAME As String = If(ENASBLED = True, "yes", "no")
                                        Dim cc3 = (CurrentLine.Comment <> MainLocalComment)
                                        If cc3 Then If CurrentLine.CommentEncodeProblem Then cc3 = False


                                        If CurrentLine.Disabled <> ENASBLED Or cc3 Then
                                            IPMAC.SetOffUsersAdrListID(CurrentLine.ID, MyConnection.GUID)
                                            Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                        End If

                                        GoTo SKIP_LINE_OFFADDRESSLIST
                                    End If
                                End If
                            Next


                            '--------------------------------------------
                            Dim DISABLED As Boolean = Not CurrentUser.Billing.StatusON
                            If MyParams.ActivateInAllTiks = False Then
                                If CurrentUser.ActiveState.LastActivityFromTikGUID > 0 And CurrentUser.ActiveState.LastActivityFromTikGUID <> MyConnection.GUID Then
                                    DISABLED = True
                                End If

                            End If

                            If CurrentUser.Billing.Tarif.AccessWhenBlocked = True Then
                                DISABLED = False
                            End If

                            '------------------------------------ADD FROM OFF USER ADD_LIST----

                            If NO_SYSTEM_ADRDRESS_LISTS = False Then

                                ' A missing off entry is added only when system lists are enabled
                                ' and the IP isn't WEB_CapIP; the stored ID is cleared first.
                                If CalcWebIP <> IPMAC.IP_INT Then
                                    IPMAC.SetOffUsersAdrListID("", MyConnection.GUID)

                                    Dim DelayedInfo As DelayedAction2 = New DelayedAction2(Nothing, IPMAC, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                    AddToActionStack(DelayedInfo, Back_MT_Controller.Parent)
                                End If
                            End If

SKIP_LINE_OFFADDRESSLIST:
                        End If

                        ' Each correct IP contributes its network to the needed set. A single IP
                        ' with IP_HALF_LONG above zero is added to the all-drop list only when its
                        ' network is neither already on the router nor queued earlier in this
                        ' cycle.
                        If NO_SYSTEM_ADRDRESS_LISTS = False Then
                            '------------------------------------------------------------------------------------
                            If IPMAC.IsCorrectIP = True Then
                                If IPMAC.IsRangeIP = False Then

                                    If IPMAC.IP_HALF_LONG > 0 Then
                                        If All_DropedLANsHalf.IndexOf(IPMAC.IP_HALF_LONG) < 0 Then
                                            All_DropedLANsHalf.Add(IPMAC.IP_HALF_LONG)
                                        End If
                                        If AllDropAdrListIPHalfCalc.IndexOf(IPMAC.IP_HALF_LONG) < 0 Then
                                            '-----------------------------------------------------NO_SYSTEM_ADRDRESS_LISTS
                                            AllDropAdrListIPHalfCalc.Add(IPMAC.IP_HALF_LONG)

                                            Dim sbs As New System.Text.StringBuilder
                                            sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                                            sbs.Append(ReturnWithLen("=list=MikroBill_All_Drop"))
                                            sbs.Append(ReturnWithLen("=comment=All Drop in " & IPMAC.IP_HALF))
                                            sbs.Append(ReturnWithLen("=address=" & IPMAC.IP_HALF) & Chr(0))
                                            AList.Add(sbs)
                                        End If

                                    End If
                                Else


                                    For calcadd1 = IPMAC.AdditionalIPs2.Count - 1 To 0 Step -1
                                        Dim spl_addr = Mid(IPMAC.AdditionalIPs2(calcadd1), 1, InStrRev(IPMAC.AdditionalIPs2(calcadd1), ".", , CompareMethod.Binary)) & "0"
                                        If spl_addr.Length > 5 Then
                                            Dim spl_addr_int = ConvertIPtoINT2(spl_addr)

                                            If All_DropedLANsHalf.IndexOf(spl_addr_int) < 0 Then
                                                All_DropedLANsHalf.Add(spl_addr_int)
                                            End If
                                            If AllDropAdrListIPHalfCalc.IndexOf(spl_addr_int) < 0 Then
                                                '-----------------------------------------------------NO_SYSTEM_ADRDRESS_LISTS
                                                AllDropAdrListIPHalfCalc.Add(spl_addr_int)
                                                spl_addr &= "/24"
                                                Dim sbs As New System.Text.StringBuilder
                                                sbs.Append(ReturnWithLen("/ip/firewall/address-list/add"))
                                                sbs.Append(ReturnWithLen("=list=MikroBill_All_Drop"))
                                                sbs.Append(ReturnWithLen("=comment=All Drop in " & spl_addr))
                                                sbs.Append(ReturnWithLen("=address=" & spl_addr) & Chr(0))
                                                AList.Add(sbs)
                                            End If
                                        End If
                                    Next


                                End If
                            End If

                            '--------------------------------------------------------------------------------------------------
                        End If

                    Next
SKIP_LINE1:
                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
                Catch ex As Exception
                    ErrorToLog(ex, "#21", False, False, False)
                End Try
            Next
            '------------------------------------
            MyConnection.DropLans.Clear()
            MyConnection.DropLans.AddRange(AllDropAdrListIPHalfCalc)
            '------------------------------------
            If MyConnection.Address_Lists_CreateFor_Tarifs = True Then
                Dim CheckForTerriffs(999, tmp_UsersArray.Count - 1) As Boolean
                For Each CurrentLine As MTRI In AddressLists
                    Try
                        ' Tariff-on entries: a comment with no usable index sends the ID to the
                        ' removal list and jumps past the break check to the next line. Otherwise
                        ' the owner and its IP record are looked up as in the first pass.
                        If CurrentLine.MTRI_Type = AdrListType.TariffOnAdrList Then
                            Dim User_A As User = Nothing
                            Dim User_B As Settings.IP_MAC_Info = Nothing
                            Dim LineID = GetStartIndex(CurrentLine.Comment)
                            Dim LineID_L = LineID(1)
                            Dim LineIndex = CInt(LineID(0))
                            If LineID_L > -1 Then
                                If CurrentLine.address2 <> 0 Then
                                    User_A = FindUserFromIP3(CurrentLine.address2, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                Else
                                    User_A = FindUserFromIP3withRanger(CurrentLine.address, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                End If
                            Else
                                DropAllDropedIPs.Add(CurrentLine.ID)
                                GoTo SKIP_LINEDOUBLE
                            End If


                            Dim PD_Tariff_INDEX = ""
                            ' The tariff key is the list name from position 17 on, past the
                            ' 16-character prefix that the expected name below is built with.
                            PD_Tariff_INDEX = Mid(CurrentLine.list, 17)


                            Dim TariffInfo = FindTarifIndex(PD_Tariff_INDEX, False, Nothing)


                            ' With owner, tariff and IP record all found, the ID is stored and a
                            ' Change is queued when the list name, the comment or the Disabled
                            ' state differs; Disabled is wanted when the user is off or IsTurbo
                            ' holds.
                            If Not IsNothing(User_A) And Not IsNothing(TariffInfo) And Not IsNothing(User_B) Then
                                Try
                                    User_B.SetTarifUsersAdrListID(CurrentLine.ID, MyConnection.GUID)
                                Catch ex As Exception
                                    ErrorToLog(ex, "#20", True, False, False)
                                End Try

                                Dim PD_NEWCOMMENT2 As String = ""
                                PD_NEWCOMMENT2 = GetComment(User_A, False)

                                If User_A.Billing.Tarif.Name.Length > 0 Then

                                    Dim tarifon_Find As String = If(User_A.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_" & User_A.Billing.Tarif.NameToMangle, "")
                                    Dim tarifon_Disa = Not User_A.Billing.StatusON Or IsTurbo(User_A, 0)
                                    Dim tarifon_com = (CurrentLine.Comment <> PD_NEWCOMMENT2)
                                    If tarifon_com Then If CurrentLine.CommentEncodeProblem Then tarifon_com = False


                                    If CurrentLine.list <> tarifon_Find Or tarifon_com Or tarifon_Disa <> CurrentLine.Disabled Then
                                        Try

                                            Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "#19", True, False, False)
                                        End Try

                                    End If

                                End If
                            Else
                                ' With an unknown tariff but a known owner, a differing comment
                                ' stores the ID, queues a Change and jumps to the next line,
                                ' skipping the strike below, so that address stays pending. The
                                ' other cases clear the IP's stored tariff-on ID.
                                If IsNothing(TariffInfo) And Not IsNothing(User_A) Then

                                    Dim PD_NEWCOMMENT2 As String = ""
                                    PD_NEWCOMMENT2 = GetComment(User_A, False)
                                    Dim cmc = (CurrentLine.Comment <> PD_NEWCOMMENT2)
                                    If cmc Then If CurrentLine.CommentEncodeProblem Then cmc = False

                                    If cmc Then
                                        Try
                                            User_B.SetTarifUsersAdrListID(CurrentLine.ID, MyConnection.GUID)

                                            Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)
                                            GoTo SKIP_LINEDOUBLE
                                        Catch ex As Exception
                                            ErrorToLog(ex, "#18", True, False, False)
                                        End Try
                                    End If
                                End If
                                Try
                                    If Not IsNothing(User_B) Then
                                        User_B.SetTarifUsersAdrListID("", MyConnection.GUID)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "#17", True, False, False)
                                End Try



                            End If
                            Try
                                ' An IP that already has a tariff-on entry is dropped from the
                                ' pending list. Whatever is left there after this pass gets an Add
                                ' queued further down. Only the first equal address is removed,
                                ' together with the comment at the same position.
                                StrikePending(All_Users_IPs, All_Users_Comments, CurrentLine.address)
                            Catch ex As Exception
                                ErrorToLog(ex, "#16", True, False, False)
                            End Try

                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "#15", True, False, False)
                    End Try
                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
SKIP_LINEDOUBLE:
                Next
            End If
            '---------------CREATE ADRESTLIST For Tarif Off---//
            If MyConnection.Address_Lists_CreateFor_Tarifs_OFF = True Then
                ' Tariff-off entries, handled the same way as the tariff-on pass; the tariff key
                ' starts at position 21, after the 20-character off prefix. An exception while
                ' reading the index is swallowed, leaving both lookups empty.
                For Each CurrentLine As MTRI In AddressLists
                    Try
                        If CurrentLine.MTRI_Type = AdrListType.TariffOffAdrList Then
                            Dim User_A As User = Nothing
                            Dim User_B As Settings.IP_MAC_Info = Nothing
                            Dim LanID = CurrentLine.address2
                            Try
                                Dim LineID = GetStartIndex(CurrentLine.Comment)
                                Dim LineID_L = LineID(1)
                                Dim LineIndex = CInt(LineID(0))
                                If LineID_L > -1 Then
                                    If CurrentLine.address2 <> 0 Then
                                        User_A = FindUserFromIP3(CurrentLine.address2, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                    Else
                                        User_A = FindUserFromIP3withRanger(CurrentLine.address, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                    End If
                                Else
                                    DropAllDropedIPs.Add(CurrentLine.ID)
                                    GoTo SKIP_LINEDOUBLEDROP
                                End If
                            Catch ex As Exception

                            End Try

                            Dim PD_Tariff_INDEX = ""

                            PD_Tariff_INDEX = Mid(CurrentLine.list, 21)

                            Dim TariffInfo = FindTarifIndex(PD_Tariff_INDEX, False, Nothing)


                            If Not IsNothing(User_A) And Not IsNothing(TariffInfo) And Not IsNothing(User_B) Then
                                User_B.SetTarifOffUsersAdrListID(CurrentLine.ID, MyConnection.GUID)

                                Dim PD_NEWCOMMENT2 As String = ""
                                PD_NEWCOMMENT2 = GetComment(User_A, False)
                                Dim PD_ChnTname = False
                                If User_A.Billing.Tarif.Name.Length > 0 Then
                                    Dim tarifon_Find As String = If(User_A.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_OFF_" & User_A.Billing.Tarif.NameToMangle, "")
                                    ' The desired Disabled value is true for an active user or
                                    ' when the tariff allows access when blocked, and false when
                                    ' the user was last active on another connection. A wrong list
                                    ' name or Disabled state queues a Change, and the comment is
                                    ' compared only when neither differs.
                                    Dim tmp_tarifflow As String = If(User_A.Billing.StatusON, "yes", "no")
                                    Dim tmp_tarifflow2 As Boolean = If(User_A.Billing.StatusON, True, False)
                                    If User_A.Billing.Tarif.AccessWhenBlocked = True Then
                                        tmp_tarifflow = "yes"
                                        tmp_tarifflow2 = True
                                    End If
                                    If MyParams.ActivateInAllTiks = False Then
                                        If User_A.ActiveState.LastActivityFromTikGUID > 0 And User_A.ActiveState.LastActivityFromTikGUID <> MyConnection.GUID Then
                                            tmp_tarifflow = "no"
                                            tmp_tarifflow2 = False

                                        End If

                                    End If

                                    If CurrentLine.list <> tarifon_Find Or CurrentLine.Disabled <> tmp_tarifflow2 Then
                                        PD_ChnTname = True
                                        Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)

                                    End If
                                End If

                                If PD_ChnTname = False Then
                                    Dim ccomm1535 = (CurrentLine.Comment <> PD_NEWCOMMENT2)
                                    If ccomm1535 Then If CurrentLine.CommentEncodeProblem Then ccomm1535 = False

                                    If ccomm1535 Then
                                        Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)
                                    End If
                                End If
                            Else
                                ' Without a full match the stored tariff-off ID is cleared; either
                                ' way the address is then struck from the pending tariff-off pair.
                                If Not IsNothing(User_B) Then
                                    User_B.SetTarifOffUsersAdrListID("", MyConnection.GUID)
                                End If
                            End If
                            StrikePending(Tarift_Off_Users_IPs, Tarift_Off_Users_Comments, CurrentLine.address)
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "#14", False, False, False)
                    End Try

                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
SKIP_LINEDOUBLEDROP:
                Next
            End If
            '---------------CREATE ADRESTLIST For Tarif Credit---//
            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit = True Then
                For Each CurrentLine As MTRI In AddressLists
                    Try
                        ' Credit entries: a comment with no usable index only adds the ID to the
                        ' removal list, and the tariff name lookup below still runs.
                        If CurrentLine.MTRI_Type = AdrListType.CreditAdrList Then
                            Dim User_A As User = Nothing
                            Dim User_B As Settings.IP_MAC_Info = Nothing
                            Dim LanID = CurrentLine.address2
                            Try
                                Dim LineID = GetStartIndex(CurrentLine.Comment)
                                Dim LineID_L = LineID(1)

                                Dim LineIndex = CInt(LineID(0))
                                If LineID_L > -1 Then
                                    If CurrentLine.address2 <> 0 Then
                                        User_A = FindUserFromIP3(CurrentLine.address2, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                    Else
                                        User_A = FindUserFromIP3withRanger(CurrentLine.address, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                    End If
                                Else
                                    DropAllDropedIPs.Add(CurrentLine.ID)
                                End If
                            Catch ex As Exception

                            End Try


                            ' The credit tariff name is read from the comment between the first
                            ' "__" and the last "\". For "x__Basic\client|5": aa = 2, bb = 9,
                            ' length (9 - 2) - 2 = 5, giving "Basic". Without "__" the name runs
                            ' from the start. If "\" is missing or nothing lies before it, the
                            ' name stays empty.
                            Dim aa As Integer = InStr(CurrentLine.Comment, "__")
                            If aa = 0 Then aa = -1
                            Dim bb As Integer = InStrRev(CurrentLine.Comment, "\")
                            Dim LocalTarifName_1 As String = ""
                            If ((bb - aa) - 2) > 0 Then
                                LocalTarifName_1 = Mid(CurrentLine.Comment, (aa + 2), (bb - aa) - 2)
                            End If
                            Dim TariffInfo = FindTarifIndex(LocalTarifName_1, False, Nothing)


                            If Not IsNothing(User_A) And Not IsNothing(TariffInfo) And Not IsNothing(User_B) Then
                                Dim LocIND = User_A.Ind
                                ' A negative owner index moves on with Continue For, skipping the
                                ' strike and the break check for this line.
                                If LocIND < 0 Then Continue For

                                User_B.SetCreditUsersTariffAdrListID(CurrentLine.ID, MyConnection.GUID)

                                Dim PD_NEWCOMMENT2 As String = ""
                                PD_NEWCOMMENT2 = GetComment(User_A, False)
                                Dim Credit_Fix_Client_Flag As Boolean = False
                                If User_A.Billing.Tarif.Name.Length > 0 Then
                                    ' An owner that is off or has money above zero no longer
                                    ' belongs on credit: the jump clears its stored credit ID and
                                    ' queues the entry's removal. Example: Money 0.01 sends the
                                    ' line there.
                                    If User_A.Billing.StatusON = False Or User_A.Billing.Money > 0 Then GoTo SKIPUSERADDRESSLISTCREDIT

                                    Dim tarifon_Find As String = If(User_A.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_Credit_" & User_A.Billing.Tarif.NameToMangle, "")

                                    If CurrentLine.list <> tarifon_Find Then
                                        Credit_Fix_Client_Flag = True
                                        Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)
                                    End If

                                End If
                                ' The expected comment is rebuilt as tariff name, "\", client and
                                ' "|" with the index, such as "Basic\client|5", the shape the name
                                ' parser above reads; an owner without a tariff gets only client,
                                ' "|" and index.
                                PD_NEWCOMMENT2 = If(User_A.Billing.Tarif.Name.Length > 0, User_A.Billing.Tarif.Name & "\" & User_A.Autorize.Client & "|" & LocIND.ToString, User_A.Autorize.Client & "|" & LocIND.ToString)
                                If Credit_Fix_Client_Flag = False Then
                                    Dim cmc = (CurrentLine.Comment <> PD_NEWCOMMENT2)
                                    If cmc Then If CurrentLine.CommentEncodeProblem Then cmc = False

                                    If cmc Then

                                        Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)
                                    End If
                                End If

                            Else
SKIPUSERADDRESSLISTCREDIT:
                                If Not IsNothing(User_B) Then User_B.SetCreditUsersTariffAdrListID("", MyConnection.GUID)
                                ' Reached by an owner that is off or in funds, or when any lookup
                                ' failed; the ID goes to the removal list.
                                DropAllDropedIPs.Add(CurrentLine.ID)
                            End If

                            ' The credit address is struck from its pending pair whatever the
                            ' outcome above.
                            StrikePending(Tarift_Credit_Users_IPs, Tarift_Credit_Users_Comments, CurrentLine.address)
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "#13", False, False, False)
                    End Try
                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub

                Next

            End If
            '----------------------
SKIP_LINE:

            ' PD_Contrr pairs each leftover IP with the comment at the same position in the loops
            ' below.
            Dim PD_Contrr As Integer = 0
            '-------- ADRESTLIST_CREATE FOR TARIFS REMOVE--------------------------
            If MyConnection.Address_Lists_CreateFor_Tarifs = True Then
                '------------------
                For Each CurrentLine As MTRI In AddressLists
                    Try
                        If CurrentLine.MTRI_Type = AdrListType.TariffOnAdrList Then
                            Dim User_A As User = Nothing
                            Dim User_B As Settings.IP_MAC_Info = Nothing
                            Dim LanID = CurrentLine.address2
                            Try
                                Dim LineID = GetStartIndex(CurrentLine.Comment)
                                Dim LineID_L = LineID(1)
                                Dim LineIndex = CInt(LineID(0))
                                If LineID_L > -1 Then
                                    If CurrentLine.address2 <> 0 Then
                                        User_A = FindUserFromIP3(LanID, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                    Else
                                        User_A = FindUserFromIP3withRanger(CurrentLine.address, LineIndex, False, -1, User_B, UsersOnThisTik, -1)
                                    End If
                                Else
                                    DropAllDropedIPs.Add(CurrentLine.ID)
                                    GoTo SKIP_LINETARIFCHECK
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "#12", True, False, False)
                            End Try

                            Dim PD_Tariff_INDEX = ""
                            If CurrentLine.list.Length > 16 Then PD_Tariff_INDEX = Mid(CurrentLine.list, 17)

                            Dim TariffInfo = FindTarifIndex(PD_Tariff_INDEX, False, Nothing)


                            If Not IsNothing(User_A) And Not IsNothing(TariffInfo) And Not IsNothing(User_B) Then
                                Dim LocIND = User_A.Ind
                                If LocIND < 0 Then GoTo SKIP_LINETARIFCHECK

                                Try
                                    User_B.SetTarifUsersAdrListID(CurrentLine.ID, MyConnection.GUID)
                                Catch ex As Exception
                                    ErrorToLog(ex, "#11", True, False, False)
                                End Try

                                Dim PD_NEWCOMMENT2 As String = ""
                                PD_NEWCOMMENT2 = GetComment(User_A, False)
                                Dim PD_ChnTname = False
                                If User_A.Billing.Tarif.Name.Length > 0 Then
                                    Dim tarifon_Find As String = If(User_A.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_" & User_A.Billing.Tarif.NameToMangle, "")
                                    Dim tarifon_Disa = Not User_A.Billing.StatusON Or IsTurbo(User_A, 0)

                                    If CurrentLine.list <> tarifon_Find Or tarifon_Disa <> CurrentLine.Disabled Then
                                        Try
                                            PD_ChnTname = True
                                            Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "#10", True, False, False)
                                        End Try
                                    End If
                                End If

                                If PD_ChnTname = False Then
                                    Dim cmc = (CurrentLine.Comment <> PD_NEWCOMMENT2)
                                    If cmc Then If CurrentLine.CommentEncodeProblem Then cmc = False

                                    If cmc Then
                                        Try
                                            Dim DELAYEDACTION As New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(DELAYEDACTION, Back_MT_Controller.Parent)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "#9", True, False, False)
                                        End Try
                                    End If
                                End If
                            Else
                                Try
                                    If Not IsNothing(User_B) Then
                                        User_B.SetTarifUsersAdrListID("", MyConnection.GUID)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "#8", True, False, False)
                                End Try
                            End If
                            Try
                                StrikePending(All_Users_IPs, All_Users_Comments, CurrentLine.address)
                            Catch ex As Exception
                                ErrorToLog(ex, "#7", True, False, False)
                            End Try
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "#6", False, False, False)
                    End Try
                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
SKIP_LINETARIFCHECK:
                Next

                ' Addresses still pending had no tariff-on entry. Each is paired with its comment
                ' by PD_Contrr and its owner looked up; for an owner with a tariff and a found IP
                ' record, the stored ID is cleared and an Add is queued. Example: the third
                ' leftover IP pairs with the third leftover comment.
                For Each CurrentLine As String In All_Users_IPs
                    Try
                        Dim User_A As User = Nothing
                        Dim User_B As Settings.IP_MAC_Info = Nothing

                        Dim PD_find = ConvertIPtoINT(CurrentLine)
                        Try
                            If PD_Contrr < All_Users_Comments.Count Then
                                Dim sds = GetStartIndex(All_Users_Comments(PD_Contrr))
                                Dim iin = sds(1)
                                Dim Line_ind = CInt(sds(0))
                                If iin > -1 Then
                                    If PD_find <> 0 Then
                                        User_A = FindUserFromIP3(PD_find, Line_ind, False, -1, User_B, UsersOnThisTik, -1)
                                    Else
                                        User_A = FindUserFromIP3withRanger(CurrentLine, Line_ind, False, -1, User_B, UsersOnThisTik, -1)
                                    End If

                                End If
                            End If
                        Catch ex As Exception

                        End Try


                        If Not IsNothing(User_A) Then
                            If User_A.Billing.Tarif.Name.Length > 0 Then

                                If CurrentLine.Length > 6 Then
                                    If Not IsNothing(User_B) Then

                                        User_B.SetTarifUsersAdrListID("", MyConnection.GUID)


                                        Dim DelayedInfo2 As DelayedAction2 = New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                        AddToActionStack(DelayedInfo2, Back_MT_Controller.Parent)
                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#5", True, False, False)
                    End Try
                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
                    ' The counter advances after each item whether or not it produced an Add,
                    ' since failures are caught inside; a break returns before it.
                    PD_Contrr += 1
                Next
            End If

            '--------------------------------------------------------------
            If MyConnection.Address_Lists_CreateFor_Tarifs_OFF = True Then
                '------------------
                PD_Contrr = 0
                ' Same pairing for leftover tariff-off addresses, each queued as an Add to the
                ' tariff-off list.
                For Each CurrentLine As String In Tarift_Off_Users_IPs
                    Try
                        Dim User_A As User = Nothing
                        Dim PD_find = ConvertIPtoINT(CurrentLine)
                        Dim User_B As Settings.IP_MAC_Info = Nothing
                        If PD_Contrr < Tarift_Off_Users_Comments.Count Then
                            Dim sds = GetStartIndex(Tarift_Off_Users_Comments(PD_Contrr))
                            Dim iin = sds(1)
                            Dim Line_ind = CInt(sds(0))
                            If iin > -1 Then
                                If PD_find <> 0 Then
                                    User_A = FindUserFromIP3(PD_find, Line_ind, False, -1, User_B, UsersOnThisTik, -1)
                                Else
                                    User_A = FindUserFromIP3withRanger(CurrentLine, Line_ind, False, -1, User_B, UsersOnThisTik, -1)
                                End If
                            End If
                        End If
                        If Not IsNothing(User_A) Then
                            If User_A.Billing.Tarif.Name.Length > 0 Then
                                If User_A.Billing.Tarif.Name.Length > 0 Then

                                    If CurrentLine.Length > 6 Then
                                        If Not IsNothing(User_B) Then

                                            User_B.SetTarifOffUsersAdrListID("", MyConnection.GUID)
                                            Dim DelayedInfo2 As DelayedAction2 = New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(DelayedInfo2, Back_MT_Controller.Parent)
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#4", False, False, False)
                    End Try
                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
                    PD_Contrr += 1
                Next

            End If

            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit = True Then
                '------------------
                PD_Contrr = 0
                For Each CurrentLine As String In Tarift_Credit_Users_IPs

                    Try
                        Dim User_A As User = Nothing
                        Dim User_B As Settings.IP_MAC_Info = Nothing
                        Dim PD_find = ConvertIPtoINT(CurrentLine)

                        ' A nonzero numeric address uses FindUserFromIP3 with the index from the
                        ' "|" comment; a zero address falls back to FindUserFromIP_old with the
                        ' address text. Failing lookups are swallowed and leave the owner empty.
                        If PD_find <> 0 Then
                            If Tarift_Credit_Users_Comments.Count > PD_Contrr Then

                                Try
                                    If PD_Contrr < Tarift_Credit_Users_Comments.Count Then
                                        Dim sds = GetStartIndex(Tarift_Credit_Users_Comments(PD_Contrr))
                                        Dim Line_ind = CInt(sds(0))
                                        User_A = FindUserFromIP3(PD_find, Line_ind, False, -1, User_B, UsersOnThisTik, -1)
                                    End If
                                Catch ex As Exception

                                End Try
                            Else
                                GoTo Skip_Line_End888
                            End If
                        Else
                            Try
                                User_A = FindUserFromIP_old(CurrentLine, CInt(GetStartIndex(Tarift_Credit_Users_Comments(PD_Contrr))(0)), MyConnection, User_B)
                            Catch ex As Exception

                            End Try
                        End If
                        Dim LocalCreditComment As String = ""
                        If Not IsNothing(User_A) Then
                            If User_A.Billing.Tarif.Name.Length > 0 Then
                                If User_A.Billing.Tarif.Name.Length > 0 Then

                                    If CurrentLine.Length > 6 Then
                                        Dim User_ind = User_A.Ind
                                        If User_ind < 0 Then GoTo Skip_Line_End888

                                        ' Looks for a credit entry whose address text equals this
                                        ' IP exactly. A hit stores its ID, queues a Change when
                                        ' the list name or comment differs, and jumps to the end;
                                        ' only without a hit is the IP record found with
                                        ' FindIPIndex and an Add queued.
                                        For Each CurrentLine2 In AddressLists
                                            If CurrentLine2.MTRI_Type = AdrListType.CreditAdrList Then
                                                If CurrentLine2.address = CurrentLine Then
                                                    If Not IsNothing(User_B) Then
                                                        User_B.SetCreditUsersTariffAdrListID(CurrentLine2.ID, MyConnection.GUID)
                                                    End If

                                                    LocalCreditComment = GetComment(User_A, False)
                                                    Dim cc1 = (CurrentLine2.Comment <> LocalCreditComment)
                                                    If cc1 Then If CurrentLine2.CommentEncodeProblem Then cc1 = False
                                                    Dim tarifon_Find As String = If(User_A.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_Credit_" & User_A.Billing.Tarif.NameToMangle, "")
                                                    If CurrentLine2.list <> tarifon_Find Or cc1 Then
                                                        Dim DelayedInfo2 As DelayedAction2 = New DelayedAction2(Nothing, User_B, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                        AddToActionStack(DelayedInfo2, Back_MT_Controller.Parent)
                                                    End If
                                                    GoTo Skip_Line_End888
                                                End If
                                            End If
                                        Next


                                        Dim CreditIP_Obj As Settings.IP_MAC_Info = FindIPIndex(User_A, ConvertIPtoINT(CurrentLine), False, "", -1, Nothing, False)


                                        If Not IsNothing(CreditIP_Obj) Then
                                            CreditIP_Obj.SetCreditUsersTariffAdrListID("", MyConnection.GUID)
                                            Dim DelayedInfo2 As DelayedAction2 = New DelayedAction2(Nothing, CreditIP_Obj, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(DelayedInfo2, Back_MT_Controller.Parent)
                                        End If


                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "#3", False, False, False)
                    End Try
' The jump target sits before the break check and the counter step, so skipped items still keep
' the counter in line with the comment list.
Skip_Line_End888:
                    If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
                    PD_Contrr += 1

                Next
            End If
            '----------------Remove addresslist IN ALL USERS

            For Each CurrentLine As String In DropAllDropedIPs
                Try
                    Dim sbs As New System.Text.StringBuilder
                    sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                    sbs.Append(ReturnWithLen("=numbers=" & CurrentLine) & Chr(0))
                    AList.Add(sbs)
                Catch ex As Exception
                    ErrorToLog(ex, "#2", False, False, False)
                End Try
                If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
            Next

            For X51 = AddressLists.Count - 1 To 0 Step -1
                Try
                    Dim CurrentLine As MTRI = AddressLists(X51)
                    If CurrentLine.MTRI_Type = AdrListType.AllDrop Then
                        Dim lol As Long = ConvertIPtoINT2(CurrentLine.address.Split(ChrW(47))(0))
                        If All_DropedLANsHalf.IndexOf(lol) < 0 Then
                            If Not CurrentLine.Comment.StartsWith("Server") Then
                                Dim sbs As New System.Text.StringBuilder
                                sbs.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                sbs.Append(ReturnWithLen("=numbers=" & CurrentLine.ID) & Chr(0))
                                AList.Add(sbs)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "#1", False, False, False)
                End Try
                If BreakSyncOneTime = True Then BreakSyncOneTime = False : ProcessDelayed(AList) : Exit Sub
            Next
        Catch ex As Exception
            ' A failure outside the per-item handlers is logged as #0, and the queued commands are
            ' still sent below.
            ErrorToLog(ex, "#0", False, False, False)
        End Try

        ' Sends every raw command gathered in AList in one batch; delayed actions were already
        ' handed to AddToActionStack as they arose.
        ProcessDelayed(AList)
    End Sub

End Class
End Namespace
