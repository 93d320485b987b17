' Builds the firewall filter rules a router should carry, reads its live /ip/firewall/filter table
' through the API and reconciles the two. DoFWFilters assembles the desired list in a fixed order,
' removes "defconf" entries and may reboot the router once after removing the fasttrack rule.
' Otherwise it passes the desired list and the remaining live rules to ChekFWrules. That method
' removes duplicate and stray "MikroBILL_" rules, creates missing ones and moves misplaced ones,
' using RemoveFWRule and MoveFWRule, then hands matched pairs to CheckSetFWrules for a per-rule
' check. A local copy of the router table is kept in step with every change so that list positions
' stay valid throughout.
Imports MikroBILL.MT_Controller
Imports MikroTikPPPOEWEBAPI
Imports Renci.SshNet

Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' The order in which rules are added to FWRList is the order ChekFWrules places them on the
    ''' router, counted from its DiffEqual offset. Exceptions are logged and swallowed, so callers
    ''' see no failure.
    ''' </summary>
    Protected Friend Sub DoFWFilters(ByRef RValue As List(Of String), MyTik As MikroTik, MyConnection As Settings.Connection)
        Try
            If MyParams.WEB_CapIP.Length < 7 Then MyParams.WEB_CapIP = GetMyFirstIP()
            If MyParams.WEB_CapIP2.Length < 7 Then MyParams.WEB_CapIP2 = GetMyFirstIP()

            Dim FWRList As New List(Of Settings.DenyListInfo)

            Dim Catch11 As New Settings.DenyListInfo(MyParams.WEB_CapIP, Settings.DenyListInfo.TargetType.AdrList, "", Settings.DenyListInfo.TargetType.AllAdr, True, True, "", "", 77777887777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}))
            Dim Catch2 As New Settings.DenyListInfo("", Settings.DenyListInfo.TargetType.AllAdr, MyParams.WEB_CapIP, Settings.DenyListInfo.TargetType.AdrList, True, True, "", "", 77777897777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}))

            Dim Catch3 As New Settings.DenyListInfo("MikroBILL_BLOCKED_FLOOD", 0, "", -1, False, True, "", "", 77777447777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), , , True)
            Dim Catch4 As New Settings.DenyListInfo("", -1, "", -1, True, True, "", "", 77777557777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), , , True)

            Dim Catch5 As New Settings.DenyListInfo("", -1, "WhiteHosts", 0, True, True, "", "", 77777117777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), , , True)
            Dim Catch6 As New Settings.DenyListInfo("WhiteHosts", 0, "", -1, True, True, "", "", 77777007777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), , , True)

            Dim Catch9 As New Settings.DenyListInfo("MikroBill_Users", 0, "", -1, True, True, "", "", 77777777777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), , , True)

            Dim Catch10 As New Settings.DenyListInfo("", -1, "MikroBill_Users", 0, True, True, "", "", 77773377777, 0, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), , , True)


            ' These fixed rules lead the list; Catch9 and Catch10 are added later, after the
            ' per-router deny list.
            FWRList.AddRange({Catch3, Catch4, Catch11, Catch2, Catch5, Catch6})

            'Soft12,Soft13
            For index = MyParams.ClientServices.Count - 1 To 0 Step -1
                If MyParams.ClientServices(index).ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.StopAds Then
                    ' The 15-digit random string always fits in a Long, whose maximum has 19
                    ' digits, so CLng cannot overflow here.
                    Dim NewClientSoft As New Settings.DenyListInfo("ADs_List", 0, "MikroBill_LinkedServices_" & MyParams.ClientServices(index).Name, 0, False, True, "", "", CLng(GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})), 6, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), "", 2, True)
                    NewClientSoft.GlobalName = "MikroBILL_ADs_" & MyParams.ClientServices(index).Name & "1"
                    ' The ad rules are enabled only when AdsToFW and StopAds are both True.
                    NewClientSoft.Enabled = MyParams.AdsToFW And MyParams.StopAds
                    NewClientSoft.OtherAction = 1
                    Dim NewClientSoft2 As New Settings.DenyListInfo("MikroBill_LinkedServices_" & MyParams.ClientServices(index).Name, 0, "ADs_List", 0, False, True, "", "", CLng(GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})), 6, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), "", 2, True)
                    NewClientSoft2.GlobalName = "MikroBILL_ADs_" & MyParams.ClientServices(index).Name & "2"
                    NewClientSoft2.Enabled = MyParams.AdsToFW And MyParams.StopAds
                    NewClientSoft2.OtherAction = 1
                    FWRList.AddRange({NewClientSoft, NewClientSoft2})
                    Continue For
                ElseIf MyParams.ClientServices(index).ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                    Dim AddressList As String = ""
                    Dim MyList = FindLanIndexFromGUID2(MyParams.ClientServices(index).FriendlyList)

                    Dim AdrtargetType As Settings.DenyListInfo.TargetType = Settings.DenyListInfo.TargetType.AllAdr
                    If Not IsNothing(MyList) Then
                        AddressList = MyList.Name
                        AdrtargetType = Settings.DenyListInfo.TargetType.AdrList
                    Else
                        Continue For
                    End If
                    Dim NewClientSoft As New Settings.DenyListInfo(AddressList, AdrtargetType, "MikroBill_LinkedServices_" & MyParams.ClientServices(index).Name, 0, False, True, "", "", CLng(GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})), 6, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), "", 2, True)
                    NewClientSoft.GlobalName = "TemporaryAccess_" & MyParams.ClientServices(index).Name & "1"
                    NewClientSoft.Enabled = True
                    NewClientSoft.OtherAction = 1
                    Dim NewClientSoft2 As New Settings.DenyListInfo("MikroBill_LinkedServices_" & MyParams.ClientServices(index).Name, 0, AddressList, AdrtargetType, False, True, "", "", CLng(GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})), 6, New List(Of Long)({Back_MT_Controller.Parent.MyConnection.GUID}), "", 2, True)
                    NewClientSoft2.GlobalName = "TemporaryAccess_" & MyParams.ClientServices(index).Name & "2"
                    NewClientSoft2.Enabled = True
                    NewClientSoft2.OtherAction = 1
                    FWRList.AddRange({NewClientSoft, NewClientSoft2})
                    Continue For
                End If
            Next

            For index = 0 To MyParams.DenyList.Count - 1
                ' The entry is cloned so that setting OtherAction does not change the stored
                ' MyParams.DenyList entry.
                Dim CloneFW As Settings.DenyListInfo = MyParams.DenyList(index).Clone
                ' A rule is included when LinkedToTik holds this router's GUID or the literal
                ' 12211221122112. Disabled rules are dropped from the desired list entirely.
                If CloneFW.LinkedToTik.IndexOf(Back_MT_Controller.Parent.MyConnection.GUID) >= 0 Or CloneFW.LinkedToTik.IndexOf(12211221122112L) >= 0 Then
                    If CloneFW.Enabled = True Then
                        ' Protocol 6 is TCP, so only non-allowing TCP rules get OtherAction 1.
                        If CloneFW.AllowAction = False And CloneFW.Proto = 6 Then
                            CloneFW.OtherAction = 1
                        Else
                            CloneFW.OtherAction = 0
                        End If
                        FWRList.Add(CloneFW)
                    End If
                End If
            Next

            FWRList.AddRange({Catch9})
            FWRList.AddRange({Catch10})


            FWRList.AddRange(GetDenyRules)


            Dim TMP As Boolean = False
            Dim ertmp As Integer = 0
            Dim NeedReboot As Boolean = False
            ' The log flag is raised only around the print request and cleared straight after. The
            ' send is done under NetworkLock, but the reply is read outside the lock.
            MyTik.TemporaryNoWriteAPIlogs = True
            SyncLock MyTik.NetworkLock
                MyTik.Send("/ip/firewall/filter/print", True)
            End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False

            RValue = MyTik.ReadToEnd()
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                Exit Sub
            End If
            ' The raw API reply is parsed into MTRI entries, indexed in the router's own rule
            ' order.
            Dim fw = MTstackF.GetMTRI(RValue)
            ' The loop walks backwards so that RemoveAt does not shift entries still to be
            ' visited.
            For index = fw.Count - 1 To 0 Step -1
                If fw(index).Comment = "defconf: fasttrack" Then
                    ' RebootedAfterDeleteFasttrack makes the removal and reboot happen at most
                    ' once per connection object. On later passes the fasttrack entry is only
                    ' dropped from the local list, so the reconciliation below ignores it.
                    If MyConnection.RebootedAfterDeleteFasttrack = False Then
                        MyConnection.RebootedAfterDeleteFasttrack = True
                        Dim tmpstr1 As New List(Of String)
                        tmpstr1.Add("/ip/firewall/filter/remove")
                        tmpstr1.Add("=numbers=" & fw(index).ID)
                        MyTik.Send3(tmpstr1)
                        RValue = MyTik.ReadToEnd(True)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                            Exit Sub
                        End If
                        ' A reboot is scheduled only when the first reply line contains "!done",
                        ' meaning the router confirmed the removal.
                        If RValue.Count > 0 Then
                            If RValue(0).Contains("!done") Then
                                NeedReboot = True
                            End If
                        End If
                    End If
                    fw.RemoveAt(index)
                ElseIf fw(index).Comment.StartsWith("defconf:") Then
                    Dim tmpstr1 As New List(Of String)
                    tmpstr1.Add("/ip/firewall/filter/remove")
                    tmpstr1.Add("=numbers=" & fw(index).ID)
                    MyTik.Send3(tmpstr1)
                    RValue = MyTik.ReadToEnd(True)
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                        Exit Sub
                    End If
                    fw.RemoveAt(index)
                End If
            Next

            ' After a reboot the sync stops without reconciling; the rules are only brought in
            ' line on a later pass, once the router is back.
            If NeedReboot = True Then
                Dim TMPstrsend As New List(Of String)
                TMPstrsend.Add("/system/reboot")
                MyTik.Send3(TMPstrsend)
                RValue = MyTik.ReadToEnd()

                If MyTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Sub

                Exit Sub
            End If

            ChekFWrules(FWRList, fw, MyTik, MyConnection)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finded is indexed in step with MyDeny, and Pos points into FW. Each matched pair is passed
    ''' to CheckFWRule, while unmatched entries were already created by ChekFWrules.
    ''' </summary>
    Public Sub CheckSetFWrules(MyDeny As List(Of Settings.DenyListInfo), FW As List(Of MTRI), Finded() As FindedInfo, MyTik As MikroTik, Myconnection As Settings.Connection)
        Try
            For index = 0 To Finded.Length - 1
                If Finded(index).Finded = True Then
                    Dim MyDenyR = MyDeny(index)
                    Dim MTRI = FW(Finded(index).Pos)
                    CheckFWRule(MTRI, MyDenyR, MyTik)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Sub ChekFWrules(MyDeny As List(Of Settings.DenyListInfo), FW As List(Of MTRI), MyTik As MikroTik, Myconnection As Settings.Connection)
        Try
            ' FWfinded holds one slot per desired rule, at the same index as in MyDeny. It records
            ' whether the rule exists on the router (Finded), where it now sits (Pos) and where it
            ' must end up (DstPos).
            Dim FWfinded(MyDeny.Count - 1) As FindedInfo
            For index = 0 To FWfinded.Length - 1
                FWfinded(index) = New FindedInfo
            Next

DoAgain:
            For index = FW.Count - 1 To 0 Step -1
                If FW(index).Comment.StartsWith("MikroBILL_") Then
                    ' Disabled "MikroBILL_" rules are re-enabled on the router; the local Disabled
                    ' flag is left unchanged.
                    If FW(index).Disabled = True Then
                        Dim str1 As New List(Of String)
                        str1.Add("/ip/firewall/filter/set")
                        str1.Add("=numbers=" & FW(index).ID)
                        str1.Add("=disabled=no")
                        MyTik.Send3(str1)
                        MyTik.ReadToEnd()
                        If MyTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Sub
                        str1 = Nothing
                    End If

                    ' When two rules share a comment, the outer entry is removed and the scan
                    ' restarts, because removal shifts indices. Since the outer loop starts from
                    ' the end, the higher copy goes each time, and only the lowest-positioned copy
                    ' survives.
                    For index2 = FW.Count - 1 To 0 Step -1
                        If index = index2 Then Continue For
                        If FW(index).Comment = FW(index2).Comment Then
                            RemoveFWRule(FW(index).ID, MyTik)
                            FW.RemoveAt(index)
                            GoTo DoAgain
                        End If
                    Next
                End If
            Next

            Dim DiffEqual As Integer = -1
            ' With OtherFirewall set, DiffEqual becomes the lowest index of any "MikroBILL_" rule,
            ' because the backward loop overwrites it with ever smaller indices. For example, with
            ' two foreign rules at 0 and 1 followed by managed rules, DiffEqual is 2, and the
            ' managed block is kept after the foreign rules.
            If Myconnection.OtherFirewall = True Then
                For index = FW.Count - 1 To 0 Step -1
                    If FW(index).Comment.StartsWith("MikroBILL_") Then
                        DiffEqual = index
                    End If
                Next
            End If

            ' When no managed rule exists yet, the block goes after all existing rules when
            ' OtherFirewall is set, and at the top otherwise.
            If DiffEqual < 0 Then
                If Myconnection.OtherFirewall = True Then
                    DiffEqual = FW.Count
                Else
                    DiffEqual = 0
                End If
            End If


            For index = FW.Count - 1 To 0 Step -1
                Dim ArrayPos As Integer = 0
                ' The expected comment is "MikroBILL_", then Name and "_" if Name is non-empty,
                ' then GUID2. For example, Name "X" with GUID2 5 gives "MikroBILL_X_5", and an
                ' empty Name gives "MikroBILL_5". The search runs off the end when nothing
                ' matches.
                While FW(index).Comment <> "MikroBILL_" & If(MyDeny(ArrayPos).Name.Length > 0, MyDeny(ArrayPos).Name & "_", "") & MyDeny(ArrayPos).GUID2
                    ArrayPos += 1
                    If ArrayPos > MyDeny.Count - 1 Then
                        Exit While
                    End If
                End While
                If ArrayPos <= MyDeny.Count - 1 Then
                    FWfinded(ArrayPos).Finded = True
                    FWfinded(ArrayPos).Pos = index
                    ' Desired rule n belongs at live position n + DiffEqual. With DiffEqual 2, the
                    ' fourth desired rule (index 3) targets position 5.
                    FWfinded(ArrayPos).DstPos = ArrayPos + DiffEqual
                Else
                    ' Managed rules that match no desired entry are deleted. Positions already
                    ' recorded are all above index, because of the backward walk, so they are
                    ' shifted down by one.
                    If FW(index).Comment.StartsWith("MikroBILL_") Then
                        RemoveFWRule(FW(index).ID, MyTik)
                        FW.RemoveAt(index)
                        For index2 = 0 To FWfinded.Length - 1
                            If FWfinded(index2).Pos >= index Then FWfinded(index2).Pos -= 1
                        Next
                    End If
                End If
            Next

            For index = 0 To FWfinded.Length - 1
                If FWfinded(index).Finded = False Then
                    ' A missing rule is created just before the entry now at its target slot, or
                    ' appended when the table is shorter. A placeholder MTRI carrying only the new
                    ' ID keeps the local list aligned with the router, and recorded positions at
                    ' or after the slot shift up by one.
                    If FW.Count > index + DiffEqual Then
                        Dim MoveBefore As String = "*0"
                        If FW.Count > index + DiffEqual Then
                            MoveBefore = FW(index + DiffEqual).ID
                        Else
                            MoveBefore = ""
                        End If
                        Dim NewID As String = CreateFWRule(MyDeny(index), Nothing, MoveBefore, "", MyTik)
                        Dim newrI As New MTRI With {.ID = NewID}
                        FW.Insert(index + DiffEqual, newrI)
                        For index2 = 0 To FWfinded.Length - 1
                            If FWfinded(index2).Pos >= index + DiffEqual Then FWfinded(index2).Pos += 1
                        Next
                    Else
                        Dim NewID As String = CreateFWRule(MyDeny(index), Nothing, "", "", MyTik)
                        Dim newrI = New MTRI With {.ID = NewID}
                        FW.Add(newrI)
                    End If
                ElseIf FWfinded(index).Pos <> index + DiffEqual Then
                    ' The router is asked to move the rule to the ID now at DstPos, and the same
                    ' move is mirrored in the local list. For example, with Pos 5 and DstPos 2,
                    ' plus1 is True and the entries recorded at 2 through 4 shift up by one, while
                    ' the moved rule's Pos is set to its target.
                    MoveFWRule(FW(FWfinded(index).Pos).ID, FW(FWfinded(index).DstPos).ID, MyTik)
                    Dim TMPMTRI = FW(FWfinded(index).Pos)
                    FW.Remove(TMPMTRI)
                    FW.Insert(FWfinded(index).DstPos, TMPMTRI)
                    Dim tmp1 As Integer, tmp2 As Integer
                    Dim plus1 As Boolean = False
                    If FWfinded(index).DstPos < FWfinded(index).Pos Then
                        plus1 = True
                        tmp1 = FWfinded(index).DstPos
                        tmp2 = FWfinded(index).Pos
                    Else
                        tmp1 = FWfinded(index).Pos
                        tmp2 = FWfinded(index).DstPos
                    End If


                    For index2 = 0 To FWfinded.Length - 1
                        If FWfinded(index2).Pos >= tmp1 And FWfinded(index2).Pos <= tmp2 Then
                            If index2 = index Then
                                FWfinded(index).Pos = index + DiffEqual
                            Else
                                If plus1 = True Then
                                    FWfinded(index2).Pos += 1
                                Else
                                    FWfinded(index2).Pos -= 1
                                End If
                            End If
                        End If
                    Next

                End If
            Next

            ' Once creation and ordering are done, each matched rule gets its individual property
            ' check.
            CheckSetFWrules(MyDeny, FW, FWfinded, MyTik, Myconnection)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one filter rule by its router ID and reads the reply so that the API stream stays in
    ''' step for the next command. Errors are logged, not raised.
    ''' </summary>
    Public Sub RemoveFWRule(ID As String, MyTik As MikroTik)
        Try
            Dim STRRemove As New List(Of String)
            STRRemove.Add("/ip/firewall/filter/remove")
            STRRemove.Add("=numbers=" & ID)
            MyTik.Send3(STRRemove)
            MyTik.ReadToEnd()
            If MyTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Sub
            STRRemove = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a move command with the rule's ID and the ID of the rule it should be placed relative
    ''' to, then drains the reply. Because ChekFWrules updates its local list itself, a failure here
    ''' leaves that list out of step with the router until the next sync.
    ''' </summary>
    Public Sub MoveFWRule(ID As String, DstID As String, MyTik As MikroTik)
        Try
            Dim Rtmp As New List(Of String)
            Rtmp.Add("/ip/firewall/filter/move")
            Rtmp.Add("=numbers=" & ID)
            Rtmp.Add("=destination=" & DstID)
            MyTik.Send3(Rtmp)
            MyTik.ReadToEnd()
            If MyTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Sub

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
