' Reconciles a MikroTik router's hotspot server address, hotspot login page, hotspot users,
' wireless access list and IP pools with the billing data held in memory, and queues PPP secrets
' for users. Each check reads one table over the API, parses the reply into MTRI records, and
' matches records to users through the comment text, name hash or MAC. It then decides for each
' record whether to leave it, change it, remove it or add a missing one. Removals are built as raw
' API sentences in a local StringBuilder list that ProcessDelayed sends at the end of the method,
' while changes and adds go to the shared action stack as DelayedAction2 objects through
' AddToActionStack. An early Exit Sub on a lost connection leaves before ProcessDelayed, so raw
' sentences queued in that run are dropped.
Imports System.Text

Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' Runs three passes in order: take the hotspot IP from the server's interface address, make
    ''' sure the login page carries the redirect line, then compare router hotspot users with the
    ''' users on this router. The IP pass comes first because the login-page pass is skipped while
    ''' MyConnection.HotSpotIP is empty.
    ''' </summary>
    Public Sub CheckHotSpot(MyTik As MikroTik, MyConnection As Settings.Connection)
        ' Raw remove sentences gathered here are sent only once, by ProcessDelayed at the end,
        ' after every record has been judged.
        Dim ADelayedActions As New List(Of StringBuilder)

        Try
            Dim FromMTarray As New List(Of String)
            ' In quick mode nothing is read or queued, and ProcessDelayed runs with an empty list.
            If Quick = False Then
                ' API logging is off only while the request is sent and is back on before the
                ' reply is read; a single-word request is sent with True, as the last word of
                ' every request in this file is.
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/hotspot/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                FromMTarray = MyTik.ReadToEnd(False, 0, False, False)
                ' Every read is followed by this connection check; on loss the method returns at
                ' once without sending anything it has queued.
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If

                '#### CHECKING OF NEW IP on Tiks ####
                For Each MTRI_Info In MTstackF.GetMTRI(FromMTarray, Back_MT_Controller.Parent)
                    ' A disabled hotspot server does not set the IP.
                    If MTRI_Info.Disabled Then Continue For
                    If MTRI_Info.InterfaceName.Length > 0 Then
                        ' Addresses are matched by interface name; when several addresses sit on
                        ' the same interface, the last one in AdrS wins, because each match
                        ' overwrites the value before it.
                        For Each addrs In AdrS
                            If addrs.InterfaceName = MTRI_Info.InterfaceName Then
                                Dim idx As Integer = FindTikIndexFromGUID(MyTik.ParentGUID)
                                If idx > -1 Then MyParams.ConnectParams(idx).HotSpotIP = addrs.address.Split("/"c)(0) : MyConnection.HotSpotIP = MyParams.ConnectParams(idx).HotSpotIP
                            End If
                        Next
                    End If
                Next
                '######################
                Dim HotSpotIPText As List(Of String)

                '######### CHANGE HOTSPOT LOGIN PAGE ########
                Try
                    ' A hotspot IP is required. With the redirect option off, the redirect line is
                    ' written commented out. An exception in this block is logged, and the user
                    ' sync below still runs.
                    If MyConnection.HotSpotIP.Length > 0 Then
                        MyTik.TemporaryNoWriteAPIlogs = True
                        ' The first query asks only for the .id of the login page file; an empty
                        ' reply leaves the page alone.
                        MyTik.Send("/file/print", False)
                        MyTik.Send("=.proplist=.id", False)
                        MyTik.Send("?name=hotspot/login.html", False)
                        MyTik.Send("?#&", True)
                        MyTik.TemporaryNoWriteAPIlogs = False
                        HotSpotIPText = MyTik.ReadToEnd(False, 0, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If

                        If HotSpotIPText.Count > 0 Then
                            ' Mid is 1-based, so this keeps the first reply line from its ninth
                            ' character on, dropping the first eight.
                            Dim HotSpotLoginHTML_ID As String = Mid(HotSpotIPText(0), 9)
                            If HotSpotLoginHTML_ID.Length > 0 Then
                                MyTik.TemporaryNoWriteAPIlogs = True
                                MyTik.Send("/file/print", False)
                                ' The second query fetches the same file's contents.
                                MyTik.Send("=.proplist=contents", False)
                                MyTik.Send("?name=hotspot/login.html", False)
                                MyTik.Send("?#&", True)
                                MyTik.TemporaryNoWriteAPIlogs = False
                                HotSpotIPText = MyTik.ReadToEnd(False, 0, False, False)
                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If

                                If HotSpotIPText.Count > 0 Then
                                    ' Drops the first thirteen characters of the reply line and
                                    ' keeps the rest as the page text.
                                    Dim HotSpotContents As String = Mid(HotSpotIPText(0), 14)
                                    ' A page under 50 characters is treated as blank and replaced
                                    ' whole by the embedded login resource plus a script block
                                    ' holding the redirect line.
                                    If HotSpotContents.Length < 50 Then
                                        'MikroBILL response
                                        HotSpotContents = My.Resources.login
                                        ' #URL# is replaced by the escaped HTTP_Back address, so
                                        ' the written line has the same form that the marker
                                        ' search below looks for.
                                        HotSpotContents &= NewLineConst & ("<script type=""text/javascript"">" & vbLf & _
                                                                                If(MyConnection.UseHotSpotRedirect, "", "//") & "  window.location.href=""#URL#""; // MikroBILL REDIRECT" & vbLf & _
                                                                            "</script>").Replace("#URL#", EscapeString(MyParams.HTTP_Back))
                                        ' The reply to /file/set is read only to drain it and
                                        ' check the connection.
                                        MyTik.Send("/file/set", False)
                                        MyTik.Send("=numbers=" & HotSpotLoginHTML_ID, False)
                                        MyTik.Send("=contents=" & HotSpotContents, True)
                                        HotSpotIPText = MyTik.ReadToEnd(False, 0, False, False)
                                        If MyTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If
                                    Else
                                        'checking HotSpotPage
                                        Dim Lines As New List(Of String)
                                        ' Splitting on LF alone keeps any CR at the line ends, and
                                        ' the later Join with vbLf gives back the same line
                                        ' breaks.
                                        Lines.AddRange(HotSpotContents.Split(Chr(10)))
                                        Dim LineID As Integer = -1
                                        Dim LineID2 As Integer = -1
                                        ' Same on/off rule as the blank-page case: an empty prefix
                                        ' makes the redirect live, and // makes it inert.
                                        Dim LineBegin As String = If(MyConnection.UseHotSpotRedirect, "", "//")

                                        For i = Lines.Count - 1 To 0 Step -1
                                            ' The search runs from the bottom, ignores case and
                                            ' surrounding spaces, and stops at the first hit, so
                                            ' only the last marker line is kept in step.
                                            If Lines(i).Trim.ToUpper.EndsWith("// MIKROBILL REDIRECT") Then LineID2 = i : Exit For
                                        Next

                                        Dim LineFound As Boolean = False
                                        If LineID2 > -1 Then
                                            Dim LineToInsert As String = LineBegin & "  window.location.href=""" & EscapeString(MyParams.HTTP_Back) & """; // MikroBILL REDIRECT"
                                            ' Only a differing line sets LineFound, so a page that
                                            ' is already correct is not written again on every
                                            ' run; toggling UseHotSpotRedirect or changing
                                            ' HTTP_Back makes it differ.
                                            If (Lines(LineID2) <> LineToInsert) Then
                                                Lines(LineID2) = LineToInsert
                                                LineFound = True
                                            End If
                                        Else
                                            For i = Lines.Count - 1 To 0 Step -1
                                                ' With no marker line, the new line goes just before
                                                ' the last //--> line, pushing that line down by
                                                ' one; a page that has neither line is left
                                                ' unchanged.
                                                If Lines(i).Trim = "//-->" Then LineID = i : Exit For
                                            Next
                                            If LineID > -1 Then
                                                Lines.Insert(LineID, LineBegin & "  window.location.href=""" & EscapeString(MyParams.HTTP_Back) & """; // MikroBILL REDIRECT")
                                                LineFound = True
                                            End If
                                        End If

                                        If LineFound Then
                                            MyTik.Send("/file/set", False)
                                            MyTik.Send("=numbers=" & HotSpotLoginHTML_ID, False)
                                            ' The whole page is written back in one /file/set,
                                            ' addressed by the .id found by the first query.
                                            MyTik.Send("=contents=" & Join(Lines.ToArray, vbLf), True)
                                            HotSpotIPText = MyTik.ReadToEnd(False, 0, False, False)
                                            If MyTik.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                '#################################################
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/hotspot/user/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                FromMTarray = MyTik.ReadToEnd(False, 0, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If

                Dim HotSpotR As New List(Of MTRI)
                For i = 0 To FromMTarray.Count - 1
                    ' Every user record is parsed, disabled ones included, because the disabled
                    ' flag is compared with billing status below.
                    HotSpotR.Add(MTstackF.FindParams_HotSpot(FromMTarray(i)))
                Next

                Dim CountedUsers As New List(Of User)
                ' Only users authorised for hotspot are counted; UserAactive is indexed by
                ' position in this list.
                For i = UsersOnThisTik.Count - 1 To 0 Step -1
                    If UsersOnThisTik(i).Autorize.HotSpot Then CountedUsers.Add(UsersOnThisTik(i))
                Next
                ' With no counted users the upper bound is -1, which gives an empty array.
                Dim UserAactive(CountedUsers.Count - 1) As Boolean

                Try
                    'check if data which exist in mikrotik is correct
                    For i = HotSpotR.Count - 1 To 0 Step -1
                        ' The walk runs from the end, so removing the current record at AccProblem
                        ' does not shift the indexes still to be visited.
                        Try
                        Dim HotSpotRec As MTRI = HotSpotR(i)
                        ' GetStartIndex parses ids out of the comment: element 1 is used as the
                        ' long id and element 0 as the short id, and a long id of -1 means none
                        ' was found.
                        Dim TikFoundIDs() As Long = GetStartIndex(HotSpotRec.Comment)
                        Dim TikFounduShortUID As Long = TikFoundIDs(1)
                        Dim TikFoundShortUID As Integer = TikFoundIDs(0)
                        Dim UsrsOnBill As User = Nothing 'get a User with changed IP

                        ' With a long id the user is looked up by it; otherwise only records whose
                        ' comment holds the (Mikro marker go on, matched by login name hash among
                        ' the users on this router. Any other record is skipped and never touched.
                        If TikFounduShortUID > -1 Then
                            'check bill user link
                            UsrsOnBill = FindUSRindexFromShortGUID(TikFounduShortUID, TikFoundShortUID, MyConnection, -1)
                        Else
                            If HotSpotRec.Comment.Contains("(Mikro") = False Then Continue For
                            UsrsOnBill = FindUSRindex2I(HotSpotRec.NameIntHash, UsersOnThisTik, False, TikFoundShortUID, -1, -1)
                        End If

                        If Not IsNothing(UsrsOnBill) Then
                            If UsrsOnBill.Autorize.HotSpot = False Then 'user is not autorized by hotspot: bad user
                                ' A linked user not authorised for hotspot has the id cleared and,
                                ' with no Continue For on this path, falls through to AccProblem,
                                ' where a prefixed record is queued for removal.
                                UsrsOnBill.ActiveState.SetHotSpotUserID("", MyConnection.GUID)
                            Else
                                ' The record's .id is stored against this connection's GUID for
                                ' later change actions.
                                UsrsOnBill.ActiveState.SetHotSpotUserID(HotSpotRec.ID, MyConnection.GUID)
                                Dim bbb As String = GetComment(UsrsOnBill, True)
                                Dim ChngCmnt As Boolean = bbb <> HotSpotRec.Comment
                                ' A comment that could not be decoded is not counted as a
                                ' difference, so it does not set off a change on every run.
                                If ChngCmnt Then If HotSpotRec.CommentEncodeProblem Then ChngCmnt = False

                                ' A difference in login, password, first lease IP or MAC, or
                                ' comment needs a change; a record that carries a MAC also counts
                                ' as different while WriteMACtoHotSpot is off.
                                If (UsrsOnBill.Autorize.LoginIntHash <> HotSpotRec.NameIntHash) Or
                                        (UsrsOnBill.Autorize.Pass <> HotSpotRec.Pass) Or
                                        (UsrsOnBill.Autorize.IP_MAC(0).IP_INT <> HotSpotRec.address2) Or
                                        (UsrsOnBill.Autorize.IP_MAC(0).MAC_INT <> HotSpotRec.MAC_address2) Or (HotSpotRec.MAC_address2 <> 0 And Not MyConnection.WriteMACtoHotSpot) Or ChngCmnt Then
                                    ' Before changing, the other records are checked for the same
                                    ' login or password, or the same IP or MAC when nonzero. And
                                    ' binds tighter than Or, so each nonzero test guards only its
                                    ' own comparison. A clash sends this record to AccProblem
                                    ' instead of changing it.
                                    For z = HotSpotR.Count - 1 To 0 Step -1 'search in ARRAY of TIK records
                                        If i = z Then Continue For
                                        Dim HotSpotRec2 As MTRI = HotSpotR(z)
                                        If UsrsOnBill.Autorize.LoginIntHash = HotSpotRec2.NameIntHash Or
                                                UsrsOnBill.Autorize.Pass = HotSpotRec2.Pass Or
                                                UsrsOnBill.Autorize.IP_MAC(0).IP_INT = HotSpotRec2.address2 And HotSpotRec2.address2 <> 0 Or
                                                UsrsOnBill.Autorize.IP_MAC(0).MAC_INT = HotSpotRec2.MAC_address2 And HotSpotRec2.MAC_address2 <> 0 Then
                                            'account Problem found on other account
                                            GoTo AccProblem
                                        End If
                                    Next
                                    'account Problem your account
                                    Dim DA As New Core_Base.DelayedAction2(Nothing, UsrsOnBill.Autorize.IP_MAC(0), Core_Base.DelayedAction2.DelayedActionID.HotSpotID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                    ' The change action carries only the first lease and the
                                    ' HotSpotID kind; the action stack works out what to write.
                                    AddToActionStack(DA, Back_MT_Controller.Parent)
                                Else
                                    'Compare Status
                                    If UsrsOnBill.Billing.StatusON = HotSpotRec.Disabled Then
                                        Dim DA As New Core_Base.DelayedAction2(Nothing, UsrsOnBill.Autorize.IP_MAC(0), Core_Base.DelayedAction2.DelayedActionID.HotSpotID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                        AddToActionStack(DA, Back_MT_Controller.Parent)
                                    End If
                                End If

                                ' Marking the user here stops the final pass from queuing an Add
                                ' for them.
                                Dim Idx As Integer = CountedUsers.IndexOf(UsrsOnBill)
                                UserAactive(Idx) = True
                                Continue For
                            End If
                        End If
AccProblem:
                        'remove accounts created from API
                        If HotSpotRec.Comment.StartsWith("MikroBILL_") Then
                            ' Only records whose comment starts with the billing prefix are
                            ' removed; any other record that reaches this label stays on the
                            ' router.
                            Dim DelayedAction As New StringBuilder
                            DelayedAction.Append(ReturnWithLen("/ip/hotspot/user/remove"))
                            ' Each word goes through ReturnWithLen, and the sentence ends with a
                            ' null character after its last word, as every raw sentence in this
                            ' file does.
                            DelayedAction.Append(ReturnWithLen("=numbers=" & HotSpotRec.ID) & vbNullChar)
                            HotSpotR.Remove(HotSpotRec)
                            ADelayedActions.Add(DelayedAction)
                            Continue For
                        End If
                        Catch ex As Exception
                            ' An exception here skips only this record.
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next i
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                Dim User As User
                'Check if user is not in mikrotik (not created account)
                For i = CountedUsers.Count - 1 To 0 Step -1 'for each account

                    Try
                        User = CountedUsers(i)
                        If User.Autorize.HotSpot = False Then Continue For 'user is not HotSpot user
                        ' Users matched to a router record above are skipped; the rest have no
                        ' record on this router.
                        If UserAactive(i) = True Then Continue For 'default is false
                        ' The old id is cleared before an Add action is queued for the first
                        ' lease.
                        User.ActiveState.SetHotSpotUserID("", MyConnection.GUID)
                        Dim DA As New Core_Base.DelayedAction2(Nothing, User.Autorize.IP_MAC(0), Core_Base.DelayedAction2.DelayedActionID.HotSpotID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(DA, Back_MT_Controller.Parent)

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

        ' Runs after a caught exception too, sending whatever removals were gathered; only the
        ' Exit Sub paths skip it.
        ProcessDelayed(ADelayedActions)
    End Sub

    ''' <summary>
    ''' Compares the wireless access list with users whose group has WriteToACL. Entries with the
    ''' prefix or marker in the comment are linked to a user and lease, then changed when state or
    ''' comment differ, or removed. Afterwards each linked user's lease with a valid MAC and no
    ''' entry gets an Add, and entries with neither comment form are never touched.
    ''' </summary>
    Public Sub CheckACL(MyTik As MikroTik, MyConnection As Settings.Connection, tmp_UsersArray As List(Of User))
        Dim ADelayedActions As New List(Of StringBuilder)
        Try
            Dim FromMTarray As New List(Of String)
            If Quick = False Then

                Dim ACLneed As Boolean = False
                ' One WriteToACL user is enough to run the check; with none, or with NO_ACL set,
                ' the method returns before reading the list and never reaches ProcessDelayed.
                For i = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = tmp_UsersArray(i)
                    If Usr.Billing.Group.WriteToACL Then
                        ACLneed = True
                        Exit For
                    End If
                Next
                If NO_ACL = True Or ACLneed = False Then Exit Sub

                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/interface/wireless/access-list/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                FromMTarray = MyTik.ReadToEnd(False, 0, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If

                Dim MTRIList As New List(Of MTRI)
                ' Rows are lease indexes and columns are user positions in tmp_UsersArray; the
                ' final pass reads it as (ipIDX, UserIdx), so a hit counts only where GuidIdx and
                ' the id parsed from the comment match those positions.
                Dim UsrACLHit(999, tmp_UsersArray.Count - 1) As Boolean ' 999 is max for hit list on mikrotik
                ' Every removal sentence is appended to this one builder, which later goes into
                ' the list as a single item.
                Dim NewUser As New StringBuilder
                For i = 0 To FromMTarray.Count - 1
                    MTRIList.Add(MTstackF.FindParams_HotSpot(FromMTarray(i)))
                Next
                Try
                    'check if data which exist in mikrotik is correct
                    For i = MTRIList.Count - 1 To 0 Step -1
                        Dim MTRI_Info As MTRI = MTRIList(i)
                        Dim BillUser As User = Nothing

                        Dim GuidIdx As Integer = -1
                        Dim UserIDX As Integer = -1

                        If MTRI_Info.Comment.StartsWith("MikroBILL_") Then
                            Dim Szukaj = GetStartIndex(MTRI_Info.Comment)
                            ' A prefixed comment must yield at least two ids, or the entry is
                            ' skipped.
                            If Szukaj.Length > 1 Then
                                UserIDX = Szukaj(0)
                                BillUser = FindUSRindexFromLeaseMAC2(MTRI_Info.MAC_address2, MyConnection, True, -1, UserIDX, "", -1, GuidIdx)
                            Else
                                Continue For
                            End If
                        ElseIf (MTRI_Info.Comment.Contains("(MikroB")) Then
                            ' Marked entries go on only when the MAC finds a user; the rest are
                            ' skipped, not removed, so RemUser is reached with no user only from
                            ' the prefix branch.
                            Dim Szukaj = GetStartIndex(MTRI_Info.Comment)
                            UserIDX = Szukaj(0)
                            BillUser = FindUSRindexFromLeaseMAC2(MTRI_Info.MAC_address2, MyConnection, True, -1, UserIDX, "", UserIDX, GuidIdx)
                            If IsNothing(BillUser) Then Continue For
                        Else
                            Continue For
                        End If


                        If IsNothing(BillUser) = False Then
                            'user is here (maybe with other IP)
                            If BillUser.Billing.Group.WriteToACL = False Then 'remove hits for user who not need be here
                                GoTo RemUser
                            End If
                            ' GuidIdx, as left by the lookup, picks the lease, the hit row and the
                            ' slot for the stored ACL id.
                            Dim Lease As Settings.IP_MAC_Info = BillUser.Autorize.IP_MAC(GuidIdx)

                            If IsNothing(Lease) = False Then
                                Lease.SetACLUserID(MTRI_Info.ID, MyConnection.GUID)
                                UsrACLHit(GuidIdx, UserIDX) = True

                                Dim TikComment As String = GetComment(BillUser, True)
                                ' A change is queued when the disabled flag does not match the
                                ' inverse of StatusON, or the comment differs; an active user
                                ' (StatusON True) with a disabled entry gives True <> False.
                                If MTRI_Info.Disabled <> Not BillUser.Billing.StatusON Or TikComment <> MTRI_Info.Comment Then
                                    Dim DA As New Core_Base.DelayedAction2(Nothing, Lease, Core_Base.DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, Core_Base.DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(DA, Back_MT_Controller.Parent)
                                End If
                            Else
                                GoTo RemUser
                            End If
                        Else
RemUser:
                            Dim DelayedAction As New StringBuilder
                            DelayedAction.Append(ReturnWithLen("/interface/wireless/access-list/remove"))
                            DelayedAction.Append(ReturnWithLen("=numbers=" & MTRI_Info.ID) & vbNullChar)

                            NewUser.Append(DelayedAction)
                            FromMTarray.RemoveAt(i)
                        End If
                    Next

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try


                'add the missing user device
                If NewUser.ToString.Length > 10 Then ADelayedActions.Add(NewUser)

                For UserIdx = tmp_UsersArray.Count - 1 To 0 Step -1

                    Try
                        Dim Us As User = tmp_UsersArray(UserIdx)
                        If Us.Billing.Group.WriteToACL Then
                            ' Only users linked to this connection get entries added here.
                            If Us.Billing.LinkedToTik3(MyConnection, False) Then
                                For ipIDX = Us.Autorize.IP_MAC.Count - 1 To 0 Step -1

                                    Try
                                        Dim Lease As Settings.IP_MAC_Info = Us.Autorize.IP_MAC(ipIDX)
                                        ' An Add is queued only for a lease that no entry claimed
                                        ' above and whose MAC is valid.
                                        If UsrACLHit(ipIDX, UserIdx) = False AndAlso Lease.IsCorrectMAC = True Then
                                            Dim DA As New Core_Base.DelayedAction2(Nothing, Lease, Core_Base.DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                                            AddToActionStack(DA, Back_MT_Controller.Parent)
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                Next
                            End If
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try


                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        ProcessDelayed(ADelayedActions)
    End Sub

    ''' <summary>
    ''' Mirrors each configured DHCP pool onto the router as a pool named with the billing prefix.
    ''' Existing pools get their ranges set when the text differs, missing ones are added, and
    ''' prefixed router pools with no configured counterpart are removed, all as raw sentences sent
    ''' together by ProcessDelayed.
    ''' </summary>
    Public Sub ProcessPools(MyTik As MikroTik, MyConnection As Settings.Connection)

        Dim ADelayedActions As New List(Of StringBuilder)
        Try
            ' With PoolsInMikroTik off, nothing is read, changed or removed.
            If Not MyConnection.PoolsInMikroTik Then Exit Sub

            Dim DelayedAction As StringBuilder
            Dim FoundedPOOLS As New List(Of String)
            MyTik.TemporaryNoWriteAPIlogs = True
            MyTik.Send("/ip/pool/print", True)
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim FromMTarray As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            Dim MTstack As List(Of MTRI) = MTstackF.GetMTRI(FromMTarray, Back_MT_Controller.Parent)

            For i = MyParams.DHCPPools.Count - 1 To 0 Step -1
                'Check existing pool

                Dim RANGES As New StringBuilder
                For Each pl In MyParams.DHCPPools(i).Ranges
                    RANGES.Append(pl.StartIP & "-" & pl.StopIP & ",")
                Next

                ' The expected router name is recorded before matching, so the removal pass keeps
                ' it whether it was found or added.
                FoundedPOOLS.Add("MikroBILL_" & MyParams.DHCPPools(i).Name)

                For Each MTRI_Info In MTstack
                    ' Names are compared in upper case against NameUP, so a router pool that
                    ' differs only in case is taken as this pool.
                    If MTRI_Info.Name.ToUpper = "MIKROBILL_" & MyParams.DHCPPools(i).NameUP Then
                        ' Any difference in the text, including range order or spacing, queues a
                        ' set.
                        If MTRI_Info.Ranges <> RANGES.ToString.TrimEnd(","c).Trim Then
                            DelayedAction = New StringBuilder
                            DelayedAction.Append(ReturnWithLen("/ip/pool/set"))
                            DelayedAction.Append(ReturnWithLen("=ranges=" & RANGES.ToString.TrimEnd(","c).Trim))
                            DelayedAction.Append(ReturnWithLen("=.id=" & MTRI_Info.ID) & vbNullChar)
                            ADelayedActions.Add(DelayedAction)
                        End If
                        ' A matched pool is never added again; the jump skips the add below.
                        GoTo NextPool
                    End If
                Next

                'Make New Profile
                DelayedAction = New StringBuilder
                DelayedAction.Append(ReturnWithLen("/ip/pool/add"))
                DelayedAction.Append(ReturnWithLen("=ranges=" & RANGES.ToString.TrimEnd(","c).Trim))
                DelayedAction.Append(ReturnWithLen("=name=" & "MikroBILL_" & MyParams.DHCPPools(i).Name) & vbNullChar)
                ADelayedActions.Add(DelayedAction)
NextPool:
            Next

            For Each MTRI_Info In MTstack
                ' The prefix is ten characters long, so this check and StartsWith limit removal to
                ' names with the prefix and something after it; IndexOf compares case-sensitively
                ' with the names recorded above.
                If MTRI_Info.Name.Length > 10 Then
                    If MTRI_Info.Name.StartsWith("MikroBILL_") Then
                        If FoundedPOOLS.IndexOf(MTRI_Info.Name) < 0 Then
                            DelayedAction = New StringBuilder
                            DelayedAction.Append(ReturnWithLen("/ip/pool/remove"))
                            DelayedAction.Append(ReturnWithLen("=.id=" & MTRI_Info.ID) & vbNullChar)
                            ADelayedActions.Add(DelayedAction)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        ProcessDelayed(ADelayedActions)
    End Sub


    ''' <summary>
    ''' Queues a PPP secret for one lease, first adding the user's PPP profile when it is new.
    ''' PPPprofiles works as a list of known profile names: once a profile is added here, later
    ''' users with the same profile skip the add.
    ''' </summary>
    Public Sub AddPPP(Usr As User, IP_Obj As Settings.IP_MAC_Info, ByRef tmpDelayedActions As List(Of StringBuilder))
        Try
            Dim DA As Core_Base.DelayedAction2
            ' An empty profile name is never added, but the secret is still queued.
            If PPPprofiles.IndexOf(Usr.Billing.PPPprofile) < 0 Then
                If Usr.Billing.PPPprofile.Length > 0 Then
                    'Make New Profile
                    Dim DelayedAction As New StringBuilder
                    DelayedAction.Append(ReturnWithLen("/ppp/profile/add"))
                    DelayedAction.Append(ReturnWithLen("=name=" & Usr.Billing.PPPprofile) & vbNullChar)
                    ' The profile sentence goes into the caller's list, and the same builder is
                    ' also wrapped, with the NoAction kind, in an action for the stack.
                    tmpDelayedActions.Add(DelayedAction)
                    PPPprofiles.Add(Usr.Billing.PPPprofile)
                    Dim DA2 As New Core_Base.DelayedAction2(DelayedAction, IP_Obj, Core_Base.DelayedAction2.DelayedActionID.NoAction, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
                    AddToActionStack(DA2, Back_MT_Controller.Parent)
                End If
            End If

            ' The profile's action is pushed before the secret's, so it comes first on the stack.
            DA = New Core_Base.DelayedAction2(Nothing, IP_Obj, Core_Base.DelayedAction2.DelayedActionID.PPPsecretID, Nothing, Core_Base.DelayedAction2.ActionType.Add, False, "")
            AddToActionStack(DA, Back_MT_Controller.Parent)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
