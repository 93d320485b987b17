' Brings one router's firewall mangle rules, routing tables, queue types and queue tree into line
' with the billing settings of one connection, over the router API. It reads the live mangle list
' and removes own rules that the connection's switches turn off. It then picks the tariffs and
' groups in use on this router and builds NeedMangle, the ordered list of wanted rules. Live rules
' are matched to that list by comment: duplicate and stale own rules are removed, changed ones
' rewritten, missing ones inserted and misplaced ones moved. The order of calls is fixed:
' ManageQueueTypes runs before and after the mangle sync, and ManageQueueTree runs last. When the
' queue tree is off, removals are queued in a delayed list that ProcessDelayed sends at the end.
Imports System.Text
Imports System.ServiceModel

Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Reads the shared MyParams tariffs and groups and UsersOnThisTik as well as its arguments.
    ''' Parent is only handed on to RemoveMangleRule, and every router call goes through MyTik.
    ''' </summary>
    Public Sub ProcessQueueTree(MyTik As MikroTik, MyConnection As Settings.Connection, Parent As MikroTikObjects)
        ' Holds removal commands that are built but not yet sent. They are sent by ProcessDelayed
        ' only on the normal path and on the two early exits that call it. Any other exit drops
        ' them.
        Dim MyDelayedCommands As New List(Of StringBuilder)
        Try
            ' Logging is turned off only around the Send of the print and turned back on before
            ' the reply is read.
            MyTik.TemporaryNoWriteAPIlogs = True
            MyTik.Send("/ip/firewall/mangle/print", True)
            MyTik.TemporaryNoWriteAPIlogs = False
            ' The raw reply is kept, because the parsed list below is changed in place and the
            ' clean-up branch at the end parses it again.
            Dim MangleResponse As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
            ' No removal command has been queued yet, so leaving here loses nothing from the
            ' delayed list.
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            Dim CurentMikroTik_Mangle As List(Of MTRI) = GetMTRI(MangleResponse, Back_MT_Controller.Parent)
            ' The first condition removes all own rules except the balance ones, when the queue
            ' tree or mangle processing is off. The second removes only the balance rules, when
            ' out-balance is off. The two can hold together.
            Dim Condition_Remove_1 As Boolean = (MyConnection.UseQueueTree = False Or MyConnection.ProcessMangle = False)
            Dim Condition_Remove_2 As Boolean = MyConnection.UseOutBalance = False
            If Condition_Remove_1 Or Condition_Remove_2 Then
                ' The list is walked from the end, so that RemoveAt never shifts an entry that has
                ' not been visited yet.
                For I As Integer = CurentMikroTik_Mangle.Count - 1 To 0 Step -1
                    Dim NextRule As MTRI = CurentMikroTik_Mangle.Item(I)
                    ' The tag marks own rules. The same value also exempts them from the final
                    ' sweep at the end.
                    If NextRule.Comment.StartsWith("MikroBILL_") Then NextRule.Tag = 1
                    If Condition_Remove_1 Then
                        ' Because of the Continue For below, a rule removed here never reaches the
                        ' balance check, which could otherwise call RemoveAt a second time on the
                        ' same index.
                        If (NextRule.Comment.StartsWith("MikroBILL_") And NextRule.Comment.StartsWith("MikroBILL_LanBallance") = False) Then
                            RemoveMangleRule(NextRule.ID, Parent)
                            CurentMikroTik_Mangle.RemoveAt(I)
                            Continue For
                        End If
                    End If
                    If Condition_Remove_2 Then
                        'remove LanBallance rules
                        If NextRule.Comment.StartsWith("MikroBILL_LanBallance") Then
                            RemoveMangleRule(NextRule.ID, Parent)
                            CurentMikroTik_Mangle.RemoveAt(I)
                        End If
                    End If
                Next
            End If
            ' The sync runs if any of three features needs it: the queue tree, out-balance, or PCQ
            ' for simple queues together with simple queues.
            If MyConnection.UseQueueTree = True Or MyConnection.UseOutBalance Or (MyConnection.UsePCQforSimpleQueues And MyConnection.UseSimpleQueues) Then
                ' A non-archived tariff is selected if its GUID is linked to this connection, or
                ' if at least one user on this router who is not reserving has it. The Exit For
                ' keeps each tariff in the list at most once.
                Dim Selected_Tarifs As New List(Of Settings.TarifInfo)
                For Each NextTarif As Settings.TarifInfo In MyParams.Tarifs
                    If NextTarif.Archive Then Continue For
                    If MyConnection.LinkedTarifs.IndexOf(NextTarif.GUID) > -1 Then
                        'tarif linked to this tik
                        NextTarif.QueueTree_TURBO = (NextTarif.Turbo.GUID > 9999 And NextTarif.TurboEnabled = True)
                        NextTarif.QueueTree_CREDIT = (NextTarif.CreditSpeedProz = 0) = False
                        NextTarif.QueueTree_BLOCKED = (NextTarif.AccessWhenBlockedSpeedPercent = 0) = False
                        Selected_Tarifs.Add(NextTarif)
                        Continue For
                    End If
                    For Each NextUser In UsersOnThisTik
                        If NextUser.Billing.Tarif.GUID <> NextTarif.GUID Then Continue For
                        If IsReserving(NextUser, 0) Then Continue For
                        ' These are the same three flag rules as in the linked branch, so both
                        ' routes into Selected_Tarifs leave the flags in the same state.
                        NextTarif.QueueTree_TURBO = (NextTarif.Turbo.GUID > 9999 And NextTarif.TurboEnabled = True)
                        NextTarif.QueueTree_CREDIT = (NextTarif.CreditSpeedProz = 0) = False
                        NextTarif.QueueTree_BLOCKED = (NextTarif.AccessWhenBlockedSpeedPercent = 0) = False
                        Selected_Tarifs.Add(NextTarif)
                        Exit For
                    Next
                Next

                ' A group is selected the same way: it lists this connection in LinkedTiks, or a
                ' user on this router who is not reserving belongs to it.
                Dim Selected_Groups As New List(Of Settings.GroupInfo)
                For Each NextGroup As Settings.GroupInfo In MyParams.Groups
                    If NextGroup.LinkedTiks.IndexOf(MyConnection.GUID) > -1 Then
                        Selected_Groups.Add(NextGroup)
                        Continue For
                    End If
                    For Each NextUser In UsersOnThisTik
                        If NextUser.Billing.Group.GUID <> NextGroup.GUID Then Continue For
                        If IsReserving(NextUser, 0) Then Continue For
                        Selected_Groups.Add(NextGroup)
                        Exit For
                    Next
                Next

                ' It runs before the mangle checks, so queue types are managed even when one of
                ' the two exits below is taken.
                ManageQueueTypes(Selected_Tarifs, Selected_Groups, MyConnection, MyTik)
                ' Leaving on either of these two paths also skips the NeedToCleanQueueTree reset
                ' near the end.
                If MyConnection.ProcessMangle = False Then
                    'delayed commands
                    ProcessDelayed(MyDelayedCommands)
                    Exit Sub
                End If
                If MyTik.Connected = False Then
                    'delayed commands
                    ProcessDelayed(MyDelayedCommands)
                    Exit Sub
                End If

                ' The position of an entry in NeedMangle is its wanted position on the router,
                ' counted from the LastOtherMangle offset. Its comment is the key used to match
                ' live rules.
                Dim NeedMangle As New List(Of MangleInfo)
                ' Holds the routing table names that must exist. It is filled in step with the
                ' balance rules, one name per visible WAN interface.
                Dim NeedLanBallance As New List(Of String)

                ' With out-balance on, each visible WAN interface gets one routing table name and its
                ' mark rule. The per-item Try keeps one bad entry from stopping the rest. These rules
                ' land ahead of the chain rules in NeedMangle, and NeedMangle order is router order.
                For II As Integer = MyConnection.InterfaceBallance.Count - 1 To 0 Step -1
                    Try
                        Dim NextItem As InterfaceBallanceInfo = MyConnection.InterfaceBallance(II)
                        If NextItem.IsWAN And NextItem.IsVisible And MyConnection.UseOutBalance Then
                            Dim NextRule As MangleInfo = GetMangleForBallance(NextItem.InterfaceName, GetMangleForBallanceInfo.MarkPacket)
                            NeedLanBallance.Add("MikroBILL_LanBallance_MARK_" & NextItem.InterfaceName)
                            If IsNothing(NextRule) = False Then NeedMangle.Add(NextRule)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                ' With the queue tree off, both group lists end up empty, NeedMangle holds only
                ' the balance rules, and ManageQueueTypes later receives no groups.
                Dim All_Required_Groups As New List(Of Settings.GroupInfo)
                If MyConnection.UseQueueTree = False Then
                    Selected_Groups.Clear()
                Else
                    All_Required_Groups.AddRange(Selected_Groups)
                    ' NullGroup is added last, so the reverse loops below emit its chain first.
                    ' For groups A and B the order is NullGroup, B, A.
                    All_Required_Groups.Add(NullGroup)
#Region "PRIVATE IP"
                    ' Condition_Server_IP is True when the server IP lies outside the 10/8,
                    ' 172.16/12, 192.168/16 and 100.64/10 ranges.
                    Dim ip As Long = ConvertIPtoINT2(MyParams.Server_IP)
                    Dim Condition_Server_IP As Boolean = Not ((ConvertIPtoINT2("10.0.0.0") <= ip And ip <= ConvertIPtoINT2("10.255.255.255")) Or
                        (ConvertIPtoINT2("172.16.0.0") <= ip And ip <= ConvertIPtoINT2("172.31.255.255")) Or
                        (ConvertIPtoINT2("192.168.0.0") <= ip And ip <= ConvertIPtoINT2("192.168.255.255")) Or
                        (ConvertIPtoINT2("100.64.0.0") <= ip And ip <= ConvertIPtoINT2("100.127.255.255")))
#End Region
                    NeedMangle.Add(New MangleInfo(
                                        "forward",
                                        "",
                                        If(MyParams.Server_IP.Length > 6 And Not Condition_Server_IP, "!" & MyParams.Server_IP, ""),
                                        "",
                                        "MikroBill_Users",
                                        "",
                                        "jump",
                                        "=jump-target=MikroBILL_Download",
                                        False,
                                        "MikroBILL_DOWN_CHAIN",
                                        "",
                                        "", ""))
                    ' The upload jump places the same address list in a different argument slot
                    ' from the download jump, and it has no server exclusion.
                    NeedMangle.Add(New MangleInfo(
                                     "prerouting",
                                     "",
                                     "",
                                     "MikroBill_Users",
                                     "",
                                     "",
                                     "jump",
                                     "=jump-target=MikroBILL_Upload",
                                     False,
                                     "MikroBILL_UP_CHAIN",
                                     "",
                                     "", ""))

                    ' Each group gets one jump in the download chain to its own chain. The group
                    ' name is used both in the address list it matches and in the target chain
                    ' name.
                    For I2 As Integer = All_Required_Groups.Count - 1 To 0 Step -1
                        Dim NextGroup As String = All_Required_Groups(I2).Name
                        If String.IsNullOrEmpty(NextGroup) Then NextGroup = "NullGroup"
                        ' Besides the group name, the comment carries the group GUID after a "|",
                        ' and the stale check looks this value up.
                        NeedMangle.Add(New MangleInfo(
                                         "MikroBILL_Download",
                                         "",
                                         "",
                                         "",
                                         "MikroBILL_Group_" & NextGroup,
                                         "",
                                         "jump",
                                         "=jump-target=MikroBILL_Download_" & NextGroup,
                                         False,
                                         "MikroBILL_Group_DOWN_" & NextGroup & "|" & All_Required_Groups(I2).GUID,
                                         "",
                                         "", ""))
                    Next
                    ' This accept is appended after all the group jumps, so it ends the download
                    ' chain for traffic that matched no group.
                    NeedMangle.Add(New MangleInfo(
                                    "MikroBILL_Download",
                                    "",
                                    "",
                                    "",
                                    "",
                                    "",
                                    "accept",
                                    "",
                                    False,
                                    "MikroBILL_DOWN_DROP",
                                    "",
                                    "", ""))

                    ' Each group chain receives, for every selected tariff, the Blocked, Turbo and
                    ' Credit rules its flags allow and then the Main rule, followed by a closing
                    ' accept. A Nothing result from GetMangleForTariff simply adds no entry.
                    For I3 As Integer = All_Required_Groups.Count - 1 To 0 Step -1
                        Dim NextGroup As String = All_Required_Groups(I3).Name
                        If String.IsNullOrEmpty(NextGroup) Then NextGroup = "NullGroup"
                        For I2 = Selected_Tarifs.Count - 1 To 0 Step -1
                            Dim NextTarif As Settings.TarifInfo = Selected_Tarifs.Item(I2)
                            If NextTarif.QueueTree_BLOCKED Then
                                Dim NewRule As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Down, RuleTypeInfo.Blocked)
                                If IsNothing(NewRule) = False Then NeedMangle.Add(NewRule)
                            End If
                            If NextTarif.QueueTree_TURBO Then
                                Dim NewRule As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Down, RuleTypeInfo.Turbo)
                                If IsNothing(NewRule) = False Then NeedMangle.Add(NewRule)
                            End If
                            If NextTarif.QueueTree_CREDIT Then
                                Dim NewRule As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Down, RuleTypeInfo.Credit)
                                If IsNothing(NewRule) = False Then NeedMangle.Add(NewRule)
                            End If
                            Dim NewRuleD As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Down, RuleTypeInfo.Main)
                            If IsNothing(NewRuleD) = False Then NeedMangle.Add(NewRuleD)
                        Next
                        NeedMangle.Add(New MangleInfo(
                                    "MikroBILL_Download_" & NextGroup,
                                    "",
                                    "",
                                    "",
                                    "",
                                    "",
                                    "accept",
                                    "",
                                    False,
                                    "MikroBILL_DOWN_" & NextGroup & "_DROP|" & All_Required_Groups(I3).GUID,
                                    "",
                                    "", ""))
                    Next

                    ' The upload side repeats the download layout with TrafficDirection.Up: group
                    ' jumps, a closing accept, then the per-group tariff rules.
                    For I3 As Integer = All_Required_Groups.Count - 1 To 0 Step -1
                        Dim NextGroup As String = All_Required_Groups(I3).Name
                        If String.IsNullOrEmpty(NextGroup) Then NextGroup = "NullGroup"
                        NeedMangle.Add(New MangleInfo(
                                         "MikroBILL_Upload",
                                         "",
                                         "",
                                         "MikroBILL_Group_" & NextGroup,
                                         "",
                                         "",
                                         "jump",
                                         "=jump-target=MikroBILL_Upload_" & NextGroup,
                                         False,
                                         "MikroBILL_Group_UP_" & NextGroup & "|" & All_Required_Groups(I3).GUID,
                                         "",
                                         "", ""))
                    Next
                    NeedMangle.Add(New MangleInfo(
                                       "MikroBILL_Upload",
                                       "",
                                       "",
                                       "",
                                       "",
                                       "",
                                       "accept",
                                       "",
                                       False,
                                       "MikroBILL_UP_DROP",
                                       "",
                                       "", ""))

                    For I3 As Integer = All_Required_Groups.Count - 1 To 0 Step -1
                        Dim NextGroup As String = All_Required_Groups(I3).Name
                        If String.IsNullOrEmpty(NextGroup) Then NextGroup = "NullGroup"
                        For I2 = Selected_Tarifs.Count - 1 To 0 Step -1
                            Dim NextTarif As Settings.TarifInfo = Selected_Tarifs.Item(I2)
                            If NextTarif.QueueTree_BLOCKED Then
                                Dim NewRule As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Up, RuleTypeInfo.Blocked)
                                If IsNothing(NewRule) = False Then NeedMangle.Add(NewRule)
                            End If
                            If NextTarif.QueueTree_TURBO Then
                                Dim NewRule As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Up, RuleTypeInfo.Turbo)
                                If IsNothing(NewRule) = False Then NeedMangle.Add(NewRule)
                            End If
                            If NextTarif.QueueTree_CREDIT Then
                                Dim NewRule As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Up, RuleTypeInfo.Credit)
                                If IsNothing(NewRule) = False Then NeedMangle.Add(NewRule)
                            End If
                            Dim NewRuleU As MangleInfo = GetMangleForTariff(NextTarif, All_Required_Groups(I3), TrafficDirection.Up, RuleTypeInfo.Main)
                            If IsNothing(NewRuleU) = False Then NeedMangle.Add(NewRuleU)
                        Next
                        NeedMangle.Add(New MangleInfo(
                                    "MikroBILL_Upload_" & NextGroup,
                                    "",
                                    "",
                                    "",
                                    "",
                                    "",
                                    "accept",
                                    "",
                                    False,
                                    "MikroBILL_UP_" & NextGroup & "_DROP|" & All_Required_Groups(I3).GUID,
                                    "",
                                    "", ""))
                    Next
                End If
                ' There is one FindedInfo per wanted rule, at the same index. When NeedMangle is
                ' empty the array has length 0 and the placement loops do nothing.
                Dim Founded_Rules(NeedMangle.Count - 1) As FindedInfo
                For IR As Integer = 0 To Founded_Rules.Length - 1
                    Founded_Rules(IR) = New FindedInfo()
                Next
#Region "check out balance"
                If MyTik.ParentConnection.UseOutBalance Then
                    ' Routing tables are only synced when Ver.Ver_INT is at least 700. Otherwise
                    ' the names in NeedLanBallance are never created.
                    If MyTik.Ver.Ver_INT >= 700 Then
                        MyTik.Send("/routing/table/print", False)
                        ' The two bounds differ only in their ninth character, L against M, and
                        ' "?#&" ANDs them. So the print returns only names that begin with the
                        ' first bound and are longer than it, which are the own tables.
                        MyTik.Send("?>name=MikroBILL", False)
                        MyTik.Send("?<name=MikroBILM", False)
                        MyTik.Send("?#&", True)
                        Dim CurentMikroTik_Routing_Table As List(Of MTRI) = GetMTRI(MyTik.ReadToEnd(False, 0, False, False), Nothing)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                        Dim Finded_Rules(NeedLanBallance.Count - 1) As Boolean
                        If CurentMikroTik_Routing_Table.Count > 0 Then
                            For Each NextRoutingRule As MTRI In CurentMikroTik_Routing_Table
                                Dim PosInCurrent As Integer = NeedLanBallance.IndexOf(NextRoutingRule.Name)
                                ' A table whose name is not wanted is removed at once rather than
                                ' queued, and its reply is read and discarded.
                                If PosInCurrent < 0 Then
                                    MyTik.Send("/routing/table/remove", False)
                                    MyTik.Send("=.id=" & NextRoutingRule.ID, True)
                                    MyTik.ReadToEnd(False, 0, False, False)
                                Else
                                    Finded_Rules(PosInCurrent) = True
                                End If
                            Next
                        End If
                        ' Every wanted name that the print did not return is added with fib=yes,
                        ' in NeedLanBallance order.
                        For I1 As Integer = 0 To Finded_Rules.Length - 1
                            If Finded_Rules(I1) Then Continue For
                            MyTik.Send("/routing/table/add", False)
                            MyTik.Send("=name=" & NeedLanBallance.Item(I1), False)
                            MyTik.Send("=fib=yes", True)
                            Dim Res As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        Next
                    End If
                End If
#End Region
' Duplicate pass: of two own rules with the same CommentIntHash, the one at the higher index is
' removed. The scan restarts after every removal because both indices are stale once the list
' shrinks.
StartDouble:
                For I1 As Integer = CurentMikroTik_Mangle.Count - 1 To 0 Step -1
                    ' Only own rules go through the duplicate and stale checks.
                    If CurentMikroTik_Mangle.Item(I1).Comment.StartsWith("MikroBILL_") = False Then Continue For
                    ' The inner scan compares against every rule in the list, own or not.
                    For I2 As Integer = CurentMikroTik_Mangle.Count - 1 To 0 Step -1
                        If I1 = I2 Then Continue For
                        If CurentMikroTik_Mangle.Item(I1).CommentIntHash = CurentMikroTik_Mangle.Item(I2).CommentIntHash Then
                            RemoveMangleRule(CurentMikroTik_Mangle.Item(I1).ID, Parent)
                            CurentMikroTik_Mangle.RemoveAt(I1)
                            GoTo StartDouble
                        End If
                    Next
                    ' The two chain jumps, the two final accepts and the balance rules skip the
                    ' GUID check. Their fixed comments contain no "|GUID" part.
                    If CurentMikroTik_Mangle.Item(I1).Comment = "MikroBILL_DOWN_CHAIN" Then Continue For
                    If CurentMikroTik_Mangle.Item(I1).Comment = "MikroBILL_UP_CHAIN" Then Continue For
                    If CurentMikroTik_Mangle.Item(I1).Comment = "MikroBILL_DOWN_DROP" Then Continue For
                    If CurentMikroTik_Mangle.Item(I1).Comment = "MikroBILL_UP_DROP" Then Continue For
                    If CurentMikroTik_Mangle.Item(I1).Comment.StartsWith("MikroBILL_LanBallance_") Then Continue For
                    Dim GUID_Tarif As Long = -1
                    ' The first value from GetStartIndex is looked up first among the selected
                    ' tariffs and then among the required groups. The rule is removed when neither
                    ' holds it, or when the value is -1 or below.
                    GUID_Tarif = GetStartIndex(CurentMikroTik_Mangle.Item(I1).Comment)(0)
                    If GUID_Tarif > -1 Then
                        Dim FindedTarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(GUID_Tarif, Selected_Tarifs)
                        Dim FindedGroup As Settings.GroupInfo
                        FindedGroup = Nothing
                        If IsNothing(FindedTarif) Then FindedGroup = FindIndexCore.FindGroupIndexFromGUID(GUID_Tarif, All_Required_Groups)
                        If IsNothing(FindedTarif) And IsNothing(FindedGroup) Then
                            RemoveMangleRule(CurentMikroTik_Mangle.Item(I1).ID, Parent)
                            CurentMikroTik_Mangle.RemoveAt(I1)
                        End If
                    Else
                        RemoveMangleRule(CurentMikroTik_Mangle.Item(I1).ID, Parent)
                        CurentMikroTik_Mangle.RemoveAt(I1)
                    End If
                Next

                ' LastOtherMangle is where own rules start. With OtherMangle on, it ends as the
                ' smallest index whose CommentUP starts with the prefix. For example, in [foreign,
                ' foreign, own] it is 2, and wanted rule k goes to index 2 + k.
                Dim LastOtherMangle As Integer = -1
                If MyConnection.OtherMangle Then
                    For I10 As Integer = CurentMikroTik_Mangle.Count - 1 To 0 Step -1
                        If CurentMikroTik_Mangle.Item(I10).CommentUP.StartsWith("MIKROBILL") Then
                            LastOtherMangle = I10
                        End If
                    Next
                End If
                ' If OtherMangle is on and no own rule exists, the rules go after all foreign
                ' ones. If OtherMangle is off, they start at the top.
                If LastOtherMangle < 0 Then
                    If MyConnection.OtherMangle = True Then
                        LastOtherMangle = CurentMikroTik_Mangle.Count
                    Else
                        LastOtherMangle = 0
                    End If
                End If
                If NeedMangle.Count > 0 Then
                    For I1 As Integer = CurentMikroTik_Mangle.Count - 1 To 0 Step -1
                        Dim I0 As Integer = 0
                        ' This is a linear search of NeedMangle by exact comment. When nothing
                        ' matches, I0 ends one past the last index.
                        Do Until CurentMikroTik_Mangle.Item(I1).Comment = NeedMangle.Item(I0).Comment
                            I0 += 1
                            If I0 > NeedMangle.Count - 1 Then Exit Do
                        Loop
                        If I0 > NeedMangle.Count - 1 Then
                            ' An own rule that is not wanted is removed. Recorded positions at or
                            ' above I1 are lowered by one, because the list shrank under them.
                            ' Foreign rules are left in place.
                            If CurentMikroTik_Mangle.Item(I1).Comment.StartsWith("MikroBILL_") Then
                                RemoveMangleRule(CurentMikroTik_Mangle.Item(I1).ID, Parent)
                                CurentMikroTik_Mangle.RemoveAt(I1)
                                For I2 As Integer = 0 To Founded_Rules.Length - 1
                                    If Founded_Rules(I2).Pos >= I1 Then
                                        Founded_Rules(I2).Pos -= 1
                                    End If
                                Next
                            End If
                            Continue For
                        End If
                        ' Pos is where the rule is now and DstPos is where it must go. Tag "1"
                        ' protects it from the final sweep.
                        Founded_Rules(I0).Finded = True
                        Founded_Rules(I0).Pos = I1
                        Founded_Rules(I0).DstPos = I0 + LastOtherMangle
                        Dim NextIT As MTRI = CurentMikroTik_Mangle.Item(I1)
                        Dim NextNEED As MangleInfo = NeedMangle.Item(I0)
                        NextIT.Tag = "1"

                        If NextNEED.Action = "mark-packet" Then
                            Try
                                ' Split on "=" turns "=new-packet-mark=X" into "",
                                ' "new-packet-mark" and "X", so element 2 is the mark name. If the
                                ' value is too short, the error is logged and the full field
                                ' comparison decides instead.
                                Dim NewMark As String = NextNEED.ActionValue.Split("=")(2)
                                If NewMark <> NextIT.NewPacketMark Then
                                    GoTo ForceChange
                                Else
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        ElseIf NextNEED.Action = "mark-routing" Then
                            Try
                                Dim NewMark As String = NextNEED.ActionValue.Split("=")(2)
                                If NewMark <> NextIT.Routing_Mark Then
                                    GoTo ForceChange
                                Else
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If
                        ' Any one field that differs makes CreateMangleRule run with the existing
                        ' item and an empty position. A changed mark jumps straight in through
                        ' ForceChange.
                        If (NextNEED.Comment <> NextIT.Comment Or
                                NextNEED.Action <> NextIT.action Or
                                NextNEED.DstAddress <> NextIT.dst_address Or
                                NextNEED.DstAddressList <> NextIT.dst_address_list Or
                                NextNEED.PacketMark <> NextIT.PacketMark Or
                                NextNEED.Passthrough <> NextIT.Passthrough Or
                                NextNEED.SrcAddress <> NextIT.src_address Or
                                NextNEED.SrcAddressList <> NextIT.src_address_list Or
                                NextNEED.Chain <> NextIT.Chain Or
                                NextNEED.ConnectionMark <> NextIT.ConnectionMark Or
                                NextNEED.InInterface <> NextIT.InInterface) Then
ForceChange:
                            CreateMangleRule(MyTik, NextIT, NextNEED, "")
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                        End If
                    Next
                End If
                ' Wanted rules are placed in ascending order. Each step can then only disturb
                ' entries not yet placed, since every earlier index already holds its final rule.
                For I1 As Integer = 0 To Founded_Rules.Length - 1
                    If Founded_Rules(I1).Finded = False Then
                        If CurentMikroTik_Mangle.Count > I1 + LastOtherMangle Then
                            Dim PosID As String = "*0"
                            If CurentMikroTik_Mangle.Count > I1 + LastOtherMangle Then
                                PosID = CurentMikroTik_Mangle.Item(I1 + LastOtherMangle).ID
                            Else
                                PosID = ""
                            End If
                            Dim NewID As String = CreateMangleRule(MyTik, Nothing, NeedMangle.Item(I1), PosID)
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                            Dim NewRule As New MTRI
                            NewRule.ID = NewID
                            CurentMikroTik_Mangle.Insert(I1 + LastOtherMangle, NewRule)
                            For I6 As Integer = 0 To Founded_Rules.Length - 1
                                If Founded_Rules(I6).Pos >= I1 + LastOtherMangle Then
                                    Founded_Rules(I6).Pos += 1
                                End If
                            Next
                        Else
                            Dim NewID As String = CreateMangleRule(MyTik, Nothing, NeedMangle.Item(I1), "")
                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                            Dim NewRule As New MTRI
                            NewRule.ID = NewID
                            CurentMikroTik_Mangle.Add(NewRule)
                            Founded_Rules(I1).Finded = True
                            Founded_Rules(I1).Pos = 0
                            Founded_Rules(I1).PosID = NewRule.ID
                        End If
                    ElseIf Founded_Rules(I1).Pos <> I1 + LastOtherMangle Then
                        ' The move is done on the router and then mirrored in the local list by
                        ' removing the item and inserting it at DstPos, so the IDs used for later
                        ' moves stay aligned.
                        MoveMangleRule(CurentMikroTik_Mangle.Item(Founded_Rules(I1).Pos).ID, CurentMikroTik_Mangle.Item(Founded_Rules(I1).DstPos).ID, MyTik)
                        Dim OLDitemR As MTRI = CurentMikroTik_Mangle.Item(Founded_Rules(I1).Pos)
                        CurentMikroTik_Mangle.Remove(OLDitemR)
                        CurentMikroTik_Mangle.Insert(Founded_Rules(I1).DstPos, OLDitemR)
                        Dim BackInc As Boolean = False
                        Dim StartRange As Integer
                        Dim EndRange As Integer
                        ' Entries between the old and new positions shift by one. For example,
                        ' from Pos 5 to DstPos 2, the entries at 2 to 4 go up by one. Moving down
                        ' instead lowers them.
                        If Founded_Rules(I1).DstPos < Founded_Rules(I1).Pos Then
                            BackInc = True
                            StartRange = Founded_Rules(I1).DstPos
                            EndRange = Founded_Rules(I1).Pos
                        Else
                            StartRange = Founded_Rules(I1).Pos
                            EndRange = Founded_Rules(I1).DstPos
                        End If
                        For I2 As Integer = 0 To Founded_Rules.Length - 1
                            If Founded_Rules(I2).Pos >= StartRange And Founded_Rules(I2).Pos <= EndRange Then
                                If I2 = I1 Then
                                    Founded_Rules(I1).Pos = I1 + LastOtherMangle
                                Else
                                    If BackInc Then Founded_Rules(I2).Pos += 1 Else Founded_Rules(I2).Pos -= 1
                                End If
                            End If
                        Next
                    End If
                Next

                ' Own rules without Tag "1" are removed on the router here. The local list is not
                ' trimmed, because it is not used again.
                For II As Integer = CurentMikroTik_Mangle.Count - 1 To 0 Step -1
                    If CurentMikroTik_Mangle.Item(II).Tag = "1" Then Continue For
                    If CurentMikroTik_Mangle.Item(II).Comment.StartsWith("MikroBILL") Then RemoveMangleRule(CurentMikroTik_Mangle.Item(II).ID, Parent)
                Next

                ' ManageQueueTypes is called a second time once the mangle rules are in place, and
                ' the queue tree is built only when it is enabled.
                ManageQueueTypes(Selected_Tarifs, Selected_Groups, MyConnection, MyTik)
                If MyConnection.UseQueueTree Then
                    ManageQueueTree(Selected_Tarifs, Selected_Groups, MyTik, MyConnection)
                End If
            End If

            ' With the queue tree off, own mangle rules, queue types and queue tree entries are
            ' queued for removal. Nothing is sent until ProcessDelayed.
            If MyConnection.UseQueueTree = False And MyTik.Connected Then
                'delete all queue tree

                If MyConnection.ProcessMangle Then
                    ' This is a fresh parse of the first reply, because the working list may have
                    ' been changed by the removals above. Balance rules are kept.
                    Dim Mangle_To_Remove As List(Of MTRI) = GetMTRI(MangleResponse, Back_MT_Controller.Parent)
                    For Each NextRule As MTRI In Mangle_To_Remove
                        If NextRule.Comment.StartsWith("MikroBILL_") Then
                            If NextRule.Comment.Contains("MikroBILL_LanBallance") = True Then Continue For
                            Dim MyDC1 As New StringBuilder
                            MyDC1.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                            ' Each word passes through ReturnWithLen. The trailing Chr(0) is the
                            ' zero-length word that ends an API sentence.
                            MyDC1.Append(ReturnWithLen("=numbers=" & NextRule.ID) & Chr(0))
                            MyDelayedCommands.Add(MyDC1)
                        End If
                    Next
                End If
                ' Own queue types are only removed when PCQ for simple queues is off. The nine
                ' fixed names listed in the test are always kept.
                If MyConnection.UsePCQforSimpleQueues = False Then
                    MyTik.TemporaryNoWriteAPIlogs = True
                    MyTik.Send("/queue/type/print", True)
                    MyTik.TemporaryNoWriteAPIlogs = False
                    Dim res As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        ' A lost connection here leaves the method without running ProcessDelayed,
                        ' so the removals already queued are dropped.
                        Exit Sub
                    End If
                    Dim CurentMikroTik_QueueTypes As List(Of MTRI) = GetMTRI(res, Back_MT_Controller.Parent)
                    For Each NextRule As MTRI In CurentMikroTik_QueueTypes
                        If NextRule.Name.StartsWith("MikroBILL_") And NextRule.Name <> "MikroBILL_PFIFO" And NextRule.Name <> "MikroBILL_SFQ" And NextRule.Name <> "MikroBILL_PCQ_DOWN" And NextRule.Name <> "MikroBILL_PCQ_UP" And NextRule.Name <> "MikroBILL_PCQ" _
                            And NextRule.Name <> "MikroBILL_CAKE_DOWN" And NextRule.Name <> "MikroBILL_CAKE_UP" And NextRule.Name <> "MikroBILL_CAKE" _
                            And NextRule.Name <> "MikroBILL_CODEL" Then
                            Dim MyDC1 As New StringBuilder
                            MyDC1.Append(ReturnWithLen("/queue/type/remove"))
                            MyDC1.Append(ReturnWithLen("=numbers=" & NextRule.ID) & Chr(0))
                            MyDelayedCommands.Add(MyDC1)
                        End If
                    Next
                End If
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/queue/tree/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                Dim Response As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
                Dim CurentMikroTik_QueueTree As List(Of MTRI) = GetMTRI(Response, Back_MT_Controller.Parent)
                ' Every queue tree entry whose name has the own prefix is queued for removal, with
                ' no exceptions.
                For Each NextRule As MTRI In CurentMikroTik_QueueTree
                    If NextRule.Name.StartsWith("MikroBILL_") Then
                        Dim MyDC1 As New StringBuilder
                        MyDC1.Append(ReturnWithLen("/queue/tree/remove"))
                        MyDC1.Append(ReturnWithLen("=numbers=" & NextRule.ID) & Chr(0))
                        MyDelayedCommands.Add(MyDC1)
                    End If
                Next
            End If
            ' The flag is cleared only on this path. Early exits and exceptions leave it set.
            MyConnection.NeedToCleanQueueTree = False
            'delayed commands
            ProcessDelayed(MyDelayedCommands)
        Catch ex As Exception
            ' Any exception ends the sync here, which also skips the delayed commands and the flag
            ' reset.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
