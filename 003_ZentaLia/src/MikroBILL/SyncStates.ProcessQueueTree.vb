' Brings the router's mangle rules, routing tables, queue types and queue tree into line with the
' tariffs, groups and balancing settings for one connection. It reads the current mangle list,
' drops rules whose feature is switched off, picks the tariffs and groups this router needs, and
' builds the full ordered list of rules that should exist. It then matches that list against the
' router by comment: rules are updated, inserted or moved into place, and leftovers are removed.
' With the queue tree off, removal commands for its rules, queue types and tree entries are queued
' in delayedAddrList and sent together by ProcessDelayed at the end. Every exchange sends under
' MyTik.NetworkLock, reads the reply after the lock is released, and returns early if the
' connection has dropped.
Imports System.Text

Namespace ZentaLia
Partial Class SyncStates


    Sub ProcessQueueTree(MyTik As MikroTik, MyConnection As Settings.Connection, Parent As MikroTikObjects)
        ' Holds length-prefixed removal commands that are collected during the run and sent in one
        ' batch by ProcessDelayed, either at the end or on the early exits when mangle processing
        ' is off.
        Dim delayedAddrList As New List(Of StringBuilder)
        Try
            ' API logging is suppressed only while the print request is sent, so the large mangle
            ' listing does not flood the log; it is switched back on before the reply is read.
            MyTik.TemporaryNoWriteAPIlogs = True
            Dim mangle_data As List(Of String)
            Dim mangle_table As List(Of MTRI)
            Dim ClearQueueTree, ClearBallance As Boolean
            SyncLock MyTik.NetworkLock
                MyTik.Send("/ip/firewall/mangle/print", True)
            End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False
            ' The reply is read outside the lock, after the request has been sent while holding
            ' it; every later request in this method follows the same pattern.
            mangle_data = MyTik.ReadToEnd(False, 0, False, False)

            ' A dropped connection here returns at once, without flushing delayedAddrList and
            ' without clearing NeedToCleanQueueTree.
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If


            mangle_table = GetMTRI(mangle_data, MikroBILL.Back_MT_Controller.Parent)

            ' Queue-tree rules count as unwanted when the queue tree is off, or when mangle
            ' processing is off for the connection; balancing rules are cleared independently when
            ' out-balance is off.
            ClearQueueTree = Not MyConnection.UseQueueTree Or Not MyConnection.ProcessMangle
            ClearBallance = Not MyConnection.UseOutBalance

            If ClearQueueTree Or ClearBallance Then
                ' Walks backwards so RemoveAt does not shift the rows still to be visited.
                For i As Integer = mangle_table.Count - 1 To 0 Step -1
                    ' Tags every surviving prefixed rule so the duplicate and orphan pass at
                    ' Relist will look at it.
                    If mangle_table(i).Comment.StartsWith("MikroBILL_") Then
                        mangle_table(i).Tag = 1
                    End If

                    If ClearQueueTree Then
                        ' Keeps LanBallance rules here because they are governed only by the
                        ' out-balance flag below.
                        If mangle_table(i).Comment.StartsWith("MikroBILL_") And Not mangle_table(i).Comment.StartsWith("MikroBILL_LanBallance") Then
                            RemoveMangleRule(mangle_table(i).ID, Parent)
                            mangle_table.RemoveAt(i)
                            Continue For
                        End If
                    End If

                    If ClearBallance Then
                        If mangle_table(i).Comment.StartsWith("MikroBILL_LanBallance") Then
                            RemoveMangleRule(mangle_table(i).ID, Parent)
                            mangle_table.RemoveAt(i)
                            Continue For
                        Else
                            Continue For
                        End If
                    Else
                        Continue For
                    End If

                Next

            End If

            ' Tariffs and groups are needed when the queue tree, out-balance or PCQ for simple
            ' queues is on; otherwise the method skips to the queue-tree cleanup near the end.
            If MyConnection.UseQueueTree Or MyConnection.UseOutBalance Or (MyConnection.UsePCQforSimpleQueues And MyConnection.UseSimpleQueues) Then
                Dim MyTarifs As New List(Of Settings.TarifInfo)
                For Each tr In MyParams.Tarifs
                    ' A non-archived tariff is taken when it is linked to this connection, or when
                    ' at least one user on this router holds it and is not reserving; the inner
                    ' loop stops at the first such user, so each tariff is added at most once.
                    If Not tr.Archive Then
                        If MyConnection.LinkedTarifs.IndexOf(tr.GUID) > -1 Then
                            ' The three QueueTree_ flags are written onto the shared tariff
                            ' objects in MyParams, so later code sees them; they decide which
                            ' extra per-tariff rules are generated below.
                            tr.QueueTree_TURBO = tr.Turbo.GUID > 9999 And tr.TurboEnabled
                            tr.QueueTree_CREDIT = tr.CreditSpeedProz <> 0
                            tr.QueueTree_BLOCKED = tr.AccessWhenBlockedSpeedPercent <> 0
                            MyTarifs.Add(tr)
                        Else
                            For Each sUser In UsersOnThisTik
                                If sUser.Billing.Tarif.GUID = tr.GUID Then
                                    If Not IsReserving(sUser, 0) Then
                                        tr.QueueTree_TURBO = tr.Turbo.GUID > 9999 And tr.TurboEnabled
                                        tr.QueueTree_CREDIT = tr.CreditSpeedProz <> 0
                                        tr.QueueTree_BLOCKED = tr.AccessWhenBlockedSpeedPercent <> 0
                                        MyTarifs.Add(tr)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                Dim MyGroups As New List(Of Settings.GroupInfo)
                For Each gr In MyParams.Groups
                    ' Groups are chosen the same way as tariffs: linked to this connection, or
                    ' used by a non-reserving user on this router.
                    If gr.LinkedTiks.IndexOf(MyConnection.GUID) > -1 Then
                        MyGroups.Add(gr)
                    Else
                        For Each sUser In UsersOnThisTik
                            If sUser.Billing.Group.GUID = gr.GUID Then
                                If Not IsReserving(sUser, 0) Then
                                    MyGroups.Add(gr)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next

                ' Queue types are managed once before the mangle rules are built and once more
                ' after they are in place.
                ManageQueueTypes(
                    MyTarifs, MyGroups, MyConnection, MyTik)

                ' With mangle processing off, the queued removals are flushed and the method ends;
                ' the mangle sync, queue tree handling and the NeedToCleanQueueTree reset are all
                ' skipped.
                If Not MyConnection.ProcessMangle Then
                    ProcessDelayed(delayedAddrList)
                    Exit Sub
                End If

                If Not MyTik.Connected Then
                    ProcessDelayed(delayedAddrList)
                    Exit Sub
                End If

                Dim BallanceMangles As New List(Of MangleInfo),
                    BallanceRules As New List(Of String)
                Dim bmi As MangleInfo
                ' For each visible WAN interface a packet-mark rule is requested and a routing
                ' table name is recorded; the name is recorded even when no rule comes back, so
                ' the table list does not depend on rule creation.
                For bIndex = MyConnection.InterfaceBallance.Count - 1 To 0 Step -1
                    ' Each interface has its own Try, so an error on one interface is logged and
                    ' the remaining interfaces are still processed.
                    Try
                        Dim currentballance As InterfaceBallanceInfo = MyConnection.InterfaceBallance.Item(bIndex)
                        If currentballance.IsWAN And currentballance.IsVisible Then
                            bmi = GetMangleForBallance(currentballance.InterfaceName, GetMangleForBallanceInfo.MarkPacket)
                            BallanceRules.Add("MikroBILL_LanBallance_MARK_" + currentballance.InterfaceName)
                            If Not IsNothing(bmi) Then
                                BallanceMangles.Add(bmi)
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' NullGroup is added as a final group, so tariff rules are also generated for
                ' users outside any named group.
                Dim MyGroupsInternal As New List(Of Settings.GroupInfo)
                If MyConnection.UseQueueTree Then
                    MyGroupsInternal.AddRange(MyGroups)
                    MyGroupsInternal.Add(NullGroup)

                    Dim ServIP = ConvertIPtoINT2(MyParams.Server_IP)
                    Dim IsManual As Boolean = Not (ConvertIPtoINT2("10.0.0.0") <= ServIP And ServIP <= ConvertIPtoINT2("10.255.255.255") Or
                        ConvertIPtoINT2("172.16.0.0") <= ServIP And ServIP <= ConvertIPtoINT2("172.31.255.255") Or
                        ConvertIPtoINT2("192.168.0.0") <= ServIP And ServIP <= ConvertIPtoINT2("192.168.255.255") Or
                        ConvertIPtoINT2("100.64.0.0") <= ServIP And ServIP <= ConvertIPtoINT2("100.127.255.255"))

                    ' The download jump excludes traffic addressed to the server only when the
                    ' server address is private and longer than six characters; for a public
                    ' address the destination field stays empty.
                    BallanceMangles.Add(New MangleInfo("forward", "", If(MyParams.Server_IP.Length > 6 And Not IsManual, "!" + MyParams.Server_IP, ""), "",
                                                       "MikroBill_Users", "", "jump", "=jump-target=MikroBILL_Download", False, "MikroBILL_DOWN_CHAIN", "", "", ""))

                    BallanceMangles.Add(New MangleInfo("prerouting", "", "", "MikroBill_Users", "", "", "jump", "=jump-target=MikroBILL_Upload", False, "MikroBILL_UP_CHAIN", "", "", ""))

                    ' Groups are walked from last to first, so NullGroup's jump comes first in
                    ' each chain. Group comments end in "|" plus the group GUID, while the two
                    ' main chain and drop rules carry no GUID.
                    For GrIndex = MyGroupsInternal.Count - 1 To 0 Step -1
                        Dim CurrentName = MyGroupsInternal(GrIndex).Name
                        If String.IsNullOrEmpty(CurrentName) Then
                            CurrentName = "NullGroup"
                        End If

                        BallanceMangles.Add(New MangleInfo("MikroBILL_Download", "", "", "", "MikroBILL_Group_" + CurrentName, "", "jump",
                                                           "=jump-target=MikroBILL_Download_" + CurrentName, False,
                                                           "MikroBILL_Group_DOWN_" + CurrentName + "|" + CStr(MyGroupsInternal(GrIndex).GUID), "", "", ""))
                    Next

                    ' The accept rule ends the main download chain after all the group jumps.
                    BallanceMangles.Add(New MangleInfo("MikroBILL_Download", "", "", "", "", "", "accept", "", False, "MikroBILL_DOWN_DROP", "", "", ""))

                    For GrIndex = MyGroupsInternal.Count - 1 To 0 Step -1
                        Dim CurrentName = MyGroupsInternal(GrIndex).Name
                        If String.IsNullOrEmpty(CurrentName) Then
                            CurrentName = "NullGroup"
                        End If

                        ' For each tariff, the blocked, turbo and credit rules go ahead of the
                        ' main rule, so the special cases sit before the general one within the
                        ' group's chain; a Nothing result from GetMangleForTariff adds no rule.
                        For i = MyTarifs.Count - 1 To 0 Step -1
                            Dim trft = MyTarifs(i)
                            If trft.QueueTree_BLOCKED Then
                                bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Down, RuleTypeInfo.Blocked)
                                If Not IsNothing(bmi) Then
                                    BallanceMangles.Add(bmi)
                                End If
                            End If


                            If trft.QueueTree_TURBO Then
                                bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Down, RuleTypeInfo.Turbo)
                                If Not IsNothing(bmi) Then
                                    BallanceMangles.Add(bmi)
                                End If
                            End If

                            If trft.QueueTree_CREDIT Then
                                bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Down, RuleTypeInfo.Credit)
                                If Not IsNothing(bmi) Then
                                    BallanceMangles.Add(bmi)
                                End If
                            End If

                            bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Down, RuleTypeInfo.Main)
                            If Not IsNothing(bmi) Then
                                BallanceMangles.Add(bmi)
                            End If
                        Next

                        ' Each group chain ends in its own accept rule, whose comment carries the
                        ' group GUID after "|".
                        BallanceMangles.Add(New MangleInfo("MikroBILL_Download_" + CurrentName, "", "", "", "", "", "accept", "", False,
                                                           "MikroBILL_DOWN_" + CurrentName + "_DROP|" + CStr(MyGroupsInternal(GrIndex).GUID), "", "", ""))
                    Next

                    ' Upload chains repeat the download layout with the source list in place of
                    ' the destination list and TrafficDirection.Up.
                    For GrIndex = MyGroupsInternal.Count - 1 To 0 Step -1
                        Dim CurrentName = MyGroupsInternal(GrIndex).Name
                        If String.IsNullOrEmpty(CurrentName) Then
                            CurrentName = "NullGroup"
                        End If

                        BallanceMangles.Add(New MangleInfo("MikroBILL_Upload", "", "", "MikroBILL_Group_" + CurrentName, "", "", "jump",
                                                           "=jump-target=MikroBILL_Upload_" + CurrentName, False,
                                                           "MikroBILL_Group_UP_" + CurrentName + "|" + CStr(MyGroupsInternal(GrIndex).GUID), "", "", ""))
                    Next

                    BallanceMangles.Add(New MangleInfo("MikroBILL_Upload", "", "", "", "", "", "accept", "", False, "MikroBILL_UP_DROP", "", "", ""))

                    For GrIndex = MyGroupsInternal.Count - 1 To 0 Step -1
                        Dim CurrentName = MyGroupsInternal(GrIndex).Name
                        If String.IsNullOrEmpty(CurrentName) Then
                            CurrentName = "NullGroup"
                        End If

                        For i = MyTarifs.Count - 1 To 0 Step -1
                            Dim trft = MyTarifs(i)

                            If trft.QueueTree_BLOCKED Then
                                bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Up, RuleTypeInfo.Blocked)
                                If Not IsNothing(bmi) Then
                                    BallanceMangles.Add(bmi)
                                End If
                            End If

                            If trft.QueueTree_TURBO Then
                                bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Up, RuleTypeInfo.Turbo)
                                If Not IsNothing(bmi) Then
                                    BallanceMangles.Add(bmi)
                                End If
                            End If


                            If trft.QueueTree_CREDIT Then
                                bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Up, RuleTypeInfo.Credit)
                                If Not IsNothing(bmi) Then
                                    BallanceMangles.Add(bmi)
                                End If
                            End If

                            bmi = GetMangleForTariff(trft, MyGroupsInternal(GrIndex), TrafficDirection.Up, RuleTypeInfo.Main)
                            If Not IsNothing(bmi) Then
                                BallanceMangles.Add(bmi)
                            End If
                        Next

                        BallanceMangles.Add(New MangleInfo("MikroBILL_Upload_" + CurrentName, "", "", "", "", "", "accept", "", False,
                                                           "MikroBILL_UP_" + CurrentName + "_DROP|" + CStr(MyGroupsInternal(GrIndex).GUID), "", "", ""))
                    Next
                Else
                    ' With the queue tree off, the group list is emptied, so the later
                    ' ManageQueueTypes call sees no groups.
                    MyGroups.Clear()
                End If

                ' One FindedInfo per desired rule records whether that rule already exists, its
                ' current index in mangle_table (Pos) and the index it should end up at (DstPos).
                Dim Finded(BallanceMangles.Count - 1) As FindedInfo
                For i = 0 To Finded.Length - 1
                    Finded(i) = New FindedInfo()
                Next

                If MyTik.ParentConnection.UseOutBalance Then
                    ' Routing tables are synced only when Ver_INT is at least 700.
                    If MyTik.Ver.Ver_INT >= 700 Then
                        Dim rt_table As List(Of MTRI)
                        SyncLock MyTik.NetworkLock
                            MyTik.Send("/routing/table/print", False)
                            ' The two name filters joined by "?#&" keep tables whose names sort
                            ' strictly between "MikroBILL" and "MikroBILM". For example,
                            ' "MikroBILL_LanBallance_MARK_ether1" passes, because it extends
                            ' "MikroBILL" and its tenth character is below "M".
                            MyTik.Send("?>name=MikroBILL", False)
                            MyTik.Send("?<name=MikroBILM", False)
                            MyTik.Send("?#&", True)
                        End SyncLock
                        rt_table = GetMTRI(MyTik.ReadToEnd(False, 0, False, False), Nothing)

                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If


                        ' Processed(k) is set when the router already has a table named
                        ' BallanceRules(k); tables the list does not name are removed from the
                        ' router, and names still unset afterwards are added with fib=yes.
                        Dim Processed(BallanceRules.Count - 1) As Boolean

                        If rt_table.Count > 0 Then
                            For Each rt_rule In rt_table
                                Dim pos = BallanceRules.IndexOf(rt_rule.Name)
                                If pos < 0 Then
                                    SyncLock MyTik.NetworkLock
                                        MyTik.Send("/routing/table/remove", False)
                                        MyTik.Send("=.id=" + rt_rule.ID, True)
                                    End SyncLock
                                    MyTik.ReadToEnd(False, 0, False, False)
                                Else
                                    Processed(pos) = True
                                End If
                            Next
                        End If

                        For i = 0 To Processed.Length - 1
                            If Processed(i) = False Then
                                SyncLock MyTik.NetworkLock
                                    MyTik.Send("/routing/table/add", False)
                                    MyTik.Send("=name=" + BallanceRules(i), False)
                                    MyTik.Send("=fib=yes", True)
                                End SyncLock

                                Dim rt_data As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)

                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If

                                Dim answer As String = ""

                            End If
                        Next
                    End If

                End If

Relist:
                ' Looks only at rows with a non-empty Tag, such as those tagged in the clearing
                ' pass. When another row has the same comment hash, this row is removed and the
                ' scan restarts from the top, because the removal shifts the indices the loop is
                ' using.
                For i = mangle_table.Count - 1 To 0 Step -1
                    If mangle_table(i).Tag.Length > 0 Then
                        For j = mangle_table.Count - 1 To 0 Step -1
                            If i = j Then
                                Continue For
                            End If

                            If mangle_table(i).CommentIntHash = mangle_table(j).CommentIntHash Then
                                RemoveMangleRule(mangle_table(i).ID, Parent)
                                mangle_table.RemoveAt(i)
                                GoTo Relist
                            End If
                        Next

                        Dim ourID As Long = -1
                        ' The main chain, drop and balancing rules carry no GUID to check, so they
                        ' are kept here and left to the matching pass below.
                        If mangle_table(i).Comment = "MikroBILL_DOWN_CHAIN" Or
                            mangle_table(i).Comment = "MikroBILL_UP_CHAIN" Or
                            mangle_table(i).Comment = "MikroBILL_DOWN_DROP" Or
                            mangle_table(i).Comment = "MikroBILL_UP_DROP" Or
                            mangle_table(i).Comment.StartsWith("MikroBILL_LanBallance_") Then
                            Continue For
                        End If
                        ' The first value from GetStartIndex is taken as a GUID. The rule is kept
                        ' when that GUID names a chosen tariff or group, and removed from the
                        ' router and the list otherwise; a negative value removes it straight
                        ' away.
                        ourID = GetStartIndex(mangle_table(i).Comment)(0)
                        If ourID > -1 Then
                            ' Groups are searched in MyGroupsInternal, which is empty when the
                            ' queue tree is off, so group-tagged rules survive only while the
                            ' queue tree is in use.
                            Dim trf = FindIndexCore.FindTarifIndexFromGUID(ourID, MyTarifs)
                            Dim grp As Settings.GroupInfo = Nothing
                            If IsNothing(trf) Then
                                grp = FindIndexCore.FindGroupIndexFromGUID(ourID, MyGroupsInternal)
                            End If

                            If IsNothing(trf) And IsNothing(grp) Then
                                RemoveMangleRule(mangle_table(i).ID, Parent)
                                mangle_table.RemoveAt(i)
                            End If
                        Else
                            RemoveMangleRule(mangle_table(i).ID, Parent)
                            mangle_table.RemoveAt(i)
                        End If
                    End If
                Next

                Dim StartPos As Integer = -1
                ' With OtherMangle set, the descending loop leaves StartPos at the lowest index
                ' whose upper-cased comment starts with "MIKROBILL", so managed rules begin where
                ' the first such rule is now.
                If MyConnection.OtherMangle Then
                    For i = mangle_table.Count - 1 To 0 Step -1
                        If mangle_table(i).CommentUP.StartsWith("MIKROBILL") Then
                            StartPos = i
                        End If
                    Next
                End If

                ' If no managed rule was found, they go after all existing rules when OtherMangle
                ' is set, and at the top otherwise. For example, with 10 rows and none managed,
                ' StartPos is 10.
                If StartPos < 0 Then
                    If MyConnection.OtherMangle Then
                        StartPos = mangle_table.Count
                    Else
                        StartPos = 0
                    End If
                End If

                If BallanceMangles.Count > 0 Then
                    ' Each router rule is looked up in BallanceMangles by exact comment with a
                    ' linear search; i ends past the last index when there is no match.
                    For i1 = mangle_table.Count - 1 To 0 Step -1
                        Dim i As Integer = 0
                        While Not mangle_table(i1).Comment = BallanceMangles(i).Comment
                            i += 1
                            If i > BallanceMangles.Count - 1 Then Exit While
                        End While
                        ' Unmatched rules with the prefix are removed, and every recorded Pos at
                        ' or after the removed index moves down by one so the positions still
                        ' point at the same rows.
                        If i > BallanceMangles.Count - 1 Then

                            If mangle_table(i1).Comment.StartsWith("MikroBILL_") Then
                                RemoveMangleRule(mangle_table(i1).ID, Parent)
                                mangle_table.RemoveAt(i1)
                                For ii = 0 To Finded.Length - 1
                                    If Finded(ii).Pos >= i1 Then
                                        Finded(ii).Pos -= 1
                                    End If
                                Next
                            End If
                        Else
                            Finded(i).Finded = True
                            Finded(i).Pos = i1
                            ' The target index is the rule's place in BallanceMangles shifted by
                            ' StartPos. For example, desired rule 3 with StartPos 4 belongs at
                            ' index 7.
                            Finded(i).DstPos = i + StartPos
                            Dim com = mangle_table(i1), ovock = BallanceMangles(i)

                            ' Tag "1" marks the row as wanted, so the final sweep leaves it in
                            ' place.
                            com.Tag = "1"

                            If ovock.Action = "mark-packet" Then
                                Try
                                    ' The mark name is the third part of the action value. For
                                    ' example, "=new-packet-mark=X" splits into "",
                                    ' "new-packet-mark" and "X", giving "X"; a different mark on
                                    ' the router jumps straight to the rewrite.
                                    Dim mark_str As String = ovock.ActionValue.Split("="c).Item(2)
                                    If mark_str <> com.NewPacketMark Then GoTo LoopNotEqual
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            ElseIf ovock.Action = "mark-routing" Then
                                Try
                                    Dim mark_str As String = ovock.ActionValue.Split("="c).Item(2)
                                    If mark_str <> com.Routing_Mark Then GoTo LoopNotEqual
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            End If

                            ' Any difference in comment, action, addresses, lists, marks,
                            ' passthrough, chain or in-interface rewrites the rule, with the
                            ' router's row passed as the existing rule and no position given.
                            If ovock.Comment <> com.Comment Or
                                ovock.Action <> com.action Or
                                ovock.DstAddress <> com.dst_address Or
                                ovock.DstAddressList <> com.dst_address_list Or
                                ovock.PacketMark <> com.PacketMark Or
                                ovock.Passthrough <> com.Passthrough Or
                                ovock.SrcAddress <> com.src_address Or
                                ovock.SrcAddressList <> com.src_address_list Or
                                ovock.Chain <> com.Chain Or
                                ovock.ConnectionMark <> com.ConnectionMark Or
                                ovock.InInterface <> com.InInterface Then
LoopNotEqual:

                                CreateMangleRule(MyTik, com, ovock, "")
                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                End If

                ' Desired rules are placed in list order, so each rule's target position is
                ' settled before the next one is handled.
                For FoundIndex = 0 To Finded.Length - 1
                    If Not Finded(FoundIndex).Finded Then
                        ' A missing rule is inserted before the row now at its target index when
                        ' one exists; otherwise it is appended at the end.
                        If mangle_table.Count > FoundIndex + StartPos Then
                            Dim pos As String = "*0"
                            If mangle_table.Count > FoundIndex + StartPos Then
                                pos = mangle_table(FoundIndex + StartPos).ID
                            Else
                                pos = ""
                            End If
                            Dim newid = CreateMangleRule(MyTik, Nothing, BallanceMangles(FoundIndex), pos)

                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If


                            ' A placeholder row carrying only the new ID keeps mangle_table in
                            ' step with the router, and every Pos at or after the insert point
                            ' moves up by one.
                            Dim _mri As New MTRI
                            _mri.ID = newid
                            mangle_table.Insert(FoundIndex + StartPos, _mri)

                            For i = 0 To Finded.Length - 1
                                If Finded(i).Pos >= FoundIndex + StartPos Then
                                    Finded(i).Pos += 1
                                End If
                            Next

                        Else
                            Dim newid = CreateMangleRule(MyTik, Nothing, BallanceMangles(FoundIndex), "")

                            If MyTik.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If

                            Dim _mri As New MTRI
                            _mri.ID = newid
                            mangle_table.Add(_mri)
                            Finded(FoundIndex).Finded = True
                            ' An appended rule is marked as found so it is never moved later.
                            Finded(FoundIndex).Pos = 0
                            Finded(FoundIndex).PosID = _mri.ID
                        End If
                    Else
                        ' A found rule is moved only when its current index differs from its
                        ' target index.
                        If Finded(FoundIndex).Pos <> FoundIndex + StartPos Then

                            ' The rule is moved on the router to sit before the row at its target
                            ' index, and the same move is then made in mangle_table.
                            MoveMangleRule(mangle_table(Finded(FoundIndex).Pos).ID, mangle_table(Finded(FoundIndex).DstPos).ID, MyTik)

                            Dim MovedItem = mangle_table(Finded(FoundIndex).Pos)
                            mangle_table.Remove(MovedItem)
                            mangle_table.Insert(Finded(FoundIndex).DstPos, MovedItem)

                            Dim isup = False
                            Dim p1, p2 As Integer
                            ' Only rows between the old and new index shift. For example, moving
                            ' from Pos 5 to DstPos 2 gives p1 = 2 and p2 = 5; entries at 2 to 4
                            ' move up to 3 to 5, and the moved rule takes its target index.
                            If Finded(FoundIndex).DstPos < Finded(FoundIndex).Pos Then
                                isup = True
                                p1 = Finded(FoundIndex).DstPos
                                p2 = Finded(FoundIndex).Pos
                            Else
                                p1 = Finded(FoundIndex).Pos
                                p2 = Finded(FoundIndex).DstPos
                            End If

                            For i = 0 To Finded.Length - 1
                                If Finded(i).Pos >= p1 And Finded(i).Pos <= p2 Then
                                    If i = FoundIndex Then

                                        Finded(FoundIndex).Pos = FoundIndex + StartPos
                                    Else
                                        If isup Then
                                            Finded(i).Pos += 1
                                        Else
                                            Finded(i).Pos -= 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                ' Any prefixed row not tagged "1" is removed from the router; mangle_table is not
                ' used for placement after this, so rows stay in the list.
                For i = mangle_table.Count - 1 To 0 Step -1
                    If mangle_table(i).Tag <> "1" And mangle_table(i).Comment.StartsWith("MikroBILL") Then
                        RemoveMangleRule(mangle_table(i).ID, Parent)
                    End If
                Next

                ' Queue types are managed again now that the mangle rules are in place, and the
                ' queue tree follows only when it is enabled.
                ManageQueueTypes(
                    MyTarifs, MyGroups, MyConnection, MyTik)

                If MyConnection.UseQueueTree Then
                    ManageQueueTree(MyTarifs, MyGroups, MyTik, MyConnection)
                End If

            End If


            ' With the queue tree off, all remaining prefixed router objects are scheduled for
            ' removal instead of being removed one by one.
            If Not MyConnection.UseQueueTree And MyTik.Connected Then

                If MyConnection.ProcessMangle Then
                    ' Parses the mangle listing read at the start again, giving a fresh set of
                    ' rows for scheduling removals, since the earlier passes removed entries from
                    ' mangle_table.
                    Dim mangle_table_MIKROTIK As List(Of MTRI) = GetMTRI(mangle_data, Back_MT_Controller.Parent)
                    For Each rem_item In mangle_table_MIKROTIK
                        If rem_item.Comment.StartsWith("MikroBILL_") Then
                            ' Balancing rules are kept, because they are governed by the
                            ' out-balance flag.
                            If Not rem_item.Comment.Contains("MikroBILL_LanBallance") Then
                                Dim b As New StringBuilder
                                b.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                                ' Each command is built as length-prefixed words with a zero byte
                                ' at the end and queued for ProcessDelayed.
                                b.Append(ReturnWithLen("=numbers=" + rem_item.ID) + Chr(0))
                                delayedAddrList.Add(b)
                            End If
                        End If
                    Next
                End If

                If Not MyConnection.UsePCQforSimpleQueues Then

                    MyTik.TemporaryNoWriteAPIlogs = True
                    SyncLock MyTik.NetworkLock
                        MyTik.Send("/queue/type/print", True)
                    End SyncLock
                    MyTik.TemporaryNoWriteAPIlogs = False
                    Dim typ_data As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)

                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If

                    Dim typ_table_MIKROTIK As List(Of MTRI) = GetMTRI(typ_data, Back_MT_Controller.Parent)
                    For Each rem_item In typ_table_MIKROTIK
                        ' Custom queue types with the prefix are removed when PCQ for simple
                        ' queues is off; the fixed PFIFO, SFQ, PCQ, CAKE and CODEL types are
                        ' always kept.
                        If rem_item.Name.StartsWith("MikroBILL_") And
                            Not rem_item.Name = "MikroBILL_PFIFO" And
                            Not rem_item.Name = "MikroBILL_SFQ" And
                            Not rem_item.Name = "MikroBILL_PCQ_DOWN" And Not rem_item.Name = "MikroBILL_PCQ_UP" And Not rem_item.Name = "MikroBILL_PCQ" _
                            And Not rem_item.Name = "MikroBILL_CAKE_DOWN" And Not rem_item.Name = "MikroBILL_CAKE_UP" And Not rem_item.Name = "MikroBILL_CAKE" _
                            And Not rem_item.Name = "MikroBILL_CODEL" Then
                            Dim b As New StringBuilder
                            b.Append(ReturnWithLen("/queue/type/remove"))
                            b.Append(ReturnWithLen("=numbers=" + rem_item.ID) + Chr(0))
                            delayedAddrList.Add(b)
                        End If
                    Next
                End If

                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/queue/tree/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                Dim tree_data As List(Of String) = MyTik.ReadToEnd(False, 0, False, False)

                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" + MyTik.ConnectID + "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If

                Dim tree_table_MIKROTIK As List(Of MTRI) = GetMTRI(tree_data, Back_MT_Controller.Parent)
                For Each rem_item In tree_table_MIKROTIK
                    ' All queue-tree entries whose names start with the prefix are scheduled for
                    ' removal.
                    If rem_item.Name.StartsWith("MikroBILL_") Then
                        Dim b As New StringBuilder
                        b.Append(ReturnWithLen("/queue/tree/remove"))
                        b.Append(ReturnWithLen("=numbers=" + rem_item.ID) + Chr(0))
                        delayedAddrList.Add(b)
                    End If
                Next
            End If
            ' The clean-up request is cleared only on this normal path; early exits and exceptions
            ' leave it set, and the queued removals are sent last.
            MyConnection.NeedToCleanQueueTree = False
            ProcessDelayed(delayedAddrList)
        Catch ex As Exception
            ' Any failure is logged and the method returns without sending the queued removals.
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

End Class
End Namespace
