' Builds the firewall filter rules this program manages on a MikroTik router and syncs the
' router's /ip/firewall/filter table to match them over the RouterOS API. DoFWFilters assembles
' the desired rule list in order: flood, friendly, web-root and WhiteHosts rules, then per-service
' rules, the enabled DenyList entries for this router, the MikroBill_Users pair and finally the
' drop rules from GetDenyRules. It reads the router's rules, deletes factory "defconf:" rules, and
' may reboot once after removing fasttrack. ChekFWrules then matches router rules to desired rules
' by comment, removing, creating and moving until the managed block follows the desired order.
' CheckSetFWrules finally checks the settings of each matched rule.
Imports ZentaLia.Settings

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Returns the drop rules plus the enabled allow-type DenyList entries linked to the given
    ''' connection's GUID, in that order.
    ''' </summary>
    Public Function GetDenyRules(MyConnection As Connection) As List(Of DenyListInfo)
        Dim RValue As New List(Of DenyListInfo)

        ' Two drop rules cover the "MikroBill_All_Drop" address list in both directions: list as
        ' source to any address, and any address to list as destination.
        Dim ALL_Drop_Rule As New DenyListInfo("MikroBill_All_Drop", DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, False, True, "", "", 77777667777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{MyConnection.GUID}}, "", 0, True)
        Dim ALL_Drop_Rule2 As New DenyListInfo("", DenyListInfo.TargetType.AllAdr, "MikroBill_All_Drop", DenyListInfo.TargetType.AdrList, False, True, "", "", 77777227777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{MyConnection.GUID}}, "", 0, True)
        ' The destination-side rule is added before the source-side one, the reverse of the
        ' parameterless overload.
        RValue.AddRange({ALL_Drop_Rule2, ALL_Drop_Rule})

        ' The "MikroBill_OFF_Users" rule passes 443 and protocol value 6 (TCP) where the drop
        ' rules pass an empty value and ProtoAED.None; it is only added when WebCapNew is off.
        If Not MyParams.WebCapNew Then
            Dim Offline_Rule As New DenyListInfo("MikroBill_OFF_Users", DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, False, True, "", 443, 77777997777, 6, New List(Of Long) From {{MyConnection.GUID}}, "", 1, True)
            RValue.Add(Offline_Rule)
        End If


        ' Only entries that are enabled, linked to this connection's GUID and have AllowAction set
        ' are appended; deny entries are skipped here.
        For I As Integer = 0 To MyParams.DenyList.Count - 1
            If MyParams.DenyList(I).LinkedToTik.IndexOf(MyConnection.GUID) >= 0 And MyParams.DenyList(I).Enabled Then
                If MyParams.DenyList(I).AllowAction Then
                    RValue.Add(MyParams.DenyList(I))
                End If
            End If
        Next



        Return RValue
    End Function
    ''' <summary>
    ''' Uses the controller's own connection GUID, puts the offline rule before both drop rules, and
    ''' adds no DenyList entries; DoFWFilters appends this result last, so these rules sit at the
    ''' end of the managed block.
    ''' </summary>
    Public Function GetDenyRules() As List(Of DenyListInfo)
        Dim RValue As New List(Of DenyListInfo)


        Dim ALL_Drop_Rule As New DenyListInfo("MikroBill_All_Drop", DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, False, True, "", "", 77777667777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)
        Dim ALL_Drop_Rule2 As New DenyListInfo("", DenyListInfo.TargetType.AllAdr, "MikroBill_All_Drop", DenyListInfo.TargetType.AdrList, False, True, "", "", 77777227777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)

        If Not MyParams.WebCapNew Then
            Dim Offline_Rule As New DenyListInfo("MikroBill_OFF_Users", DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, False, True, "", 443, 77777997777, 6, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 1, True)
            RValue.Add(Offline_Rule)
        End If

        ' Source-side drop rule first, then the destination-side one.
        RValue.AddRange({ALL_Drop_Rule, ALL_Drop_Rule2})

        Return RValue
    End Function

    ''' <summary>
    ''' Builds the desired rule list, reads and cleans the router's filter table, then hands both to
    ''' ChekFWrules; RValue returns to the caller the last raw reply lines read from the router.
    ''' </summary>
    Protected Friend Sub DoFWFilters(ByRef RValue As List(Of String), MyTik As MikroTik, MyConnection As Connection)
        Try
            ' Seven characters is the length of the shortest dotted IPv4 address, so anything
            ' shorter is replaced with GetMyFirstIP and saved back into MyParams.
            If MyParams.WEB_CapIP.Length < 7 Then
                MyParams.WEB_CapIP = GetMyFirstIP()
            End If
            If MyParams.WEB_CapIP2.Length < 7 Then
                MyParams.WEB_CapIP2 = GetMyFirstIP()
            End If
            Dim MyDeny As New List(Of DenyListInfo)

            ' The web-root rules match WEB_CapIP as a single IP address, once as source and once
            ' as destination.
            Dim WebrootAccess_Rule As New DenyListInfo(MyParams.WEB_CapIP, DenyListInfo.TargetType.IPaddr, "", DenyListInfo.TargetType.AllAdr, True, True, "", "", 77777887777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, False)
            Dim WebrootAccess_Rule2 As New DenyListInfo("", DenyListInfo.TargetType.AllAdr, MyParams.WEB_CapIP, DenyListInfo.TargetType.IPaddr, True, True, "", "", 77777897777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, False)

            Dim FloodAccess_Rule As New DenyListInfo("MikroBILL_BLOCKED_FLOOD", DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, False, True, "", "", 77777447777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)

            Dim MikroBill_Friendly_Access_Rule As New DenyListInfo("", DenyListInfo.TargetType.AllAdr, "", DenyListInfo.TargetType.AllAdr, True, True, "", "", 77777557777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)

            Dim Friendly_Access_Rule2 As New DenyListInfo("", DenyListInfo.TargetType.AllAdr, "WhiteHosts", DenyListInfo.TargetType.AdrList, True, True, "", "", 77777117777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)
            Dim Friendly_Access_Rule As New DenyListInfo("WhiteHosts", DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, True, True, "", "", 77777007777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)

            Dim MikroBill_Users As New DenyListInfo("MikroBill_Users", DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, True, True, "", "", 77777777777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)

            Dim MikroBill_Users_out As New DenyListInfo("", DenyListInfo.TargetType.AllAdr, "MikroBill_Users", DenyListInfo.TargetType.AdrList, True, True, "", "", 77773377777, ZentaLia.Settings.DenyListInfo.ProtoAED.None, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 0, True)

            ' The order of MyDeny is the order the rules will take on the router, because
            ' ChekFWrules places desired rule i at position i plus the block's starting index.
            MyDeny.AddRange({FloodAccess_Rule, MikroBill_Friendly_Access_Rule, WebrootAccess_Rule, WebrootAccess_Rule2, Friendly_Access_Rule2, Friendly_Access_Rule})


            ' Walks the services from last to first, so their rule pairs appear in reverse order
            ' of ClientServices.
            For x = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim MyCustomInfo = MyParams.ClientServices(x)
                If MyCustomInfo.ServiceType = CustomServiceInfo.ServiceTypeInfo.StopAds Then
                    ' Each rule passes a fresh 15-digit random string in the position where the
                    ' fixed rules pass a numeric constant.
                    Dim AddrListIN = New DenyListInfo("ADs_List", ZentaLia.Settings.DenyListInfo.TargetType.AdrList, "MikroBill_LinkedServices_" & MyCustomInfo.Name, ZentaLia.Settings.DenyListInfo.TargetType.AdrList, False, True, "", "", GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), ZentaLia.Settings.DenyListInfo.ProtoAED.TCP, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 2, True)
                    AddrListIN.GlobalName = "MikroBILL_ADs_" & MyCustomInfo.Name & "1"
                    ' StopAds rules are still added when disabled, but they are enabled only when
                    ' both AdsToFW and StopAds are set.
                    AddrListIN.Enabled = MyParams.AdsToFW And MyParams.StopAds
                    AddrListIN.OtherAction = 1

                    Dim AddrListOut = New DenyListInfo("MikroBill_LinkedServices_" & MyCustomInfo.Name, ZentaLia.Settings.DenyListInfo.TargetType.AdrList, "ADs_List", ZentaLia.Settings.DenyListInfo.TargetType.AdrList, False, True, "", "", GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), ZentaLia.Settings.DenyListInfo.ProtoAED.TCP, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 2, True)
                    AddrListOut.GlobalName = "MikroBILL_ADs_" & MyCustomInfo.Name & "2"
                    AddrListOut.Enabled = MyParams.AdsToFW And MyParams.StopAds
                    AddrListOut.OtherAction = 1

                    MyDeny.AddRange({AddrListIN,
                                 AddrListOut})

                ElseIf MyCustomInfo.ServiceType = CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                    Dim DstAddr As String = ""
                    ' FriendlyAccess needs the LAN list named by FriendlyList; if it is not found,
                    ' the service gets no rules at all.
                    Dim MyLanList = FindIndexCore.FindLanIndexFromGUID2(MyCustomInfo.FriendlyList)
                    Dim DstAddrType As DenyListInfo.TargetType = ZentaLia.Settings.DenyListInfo.TargetType.AllAdr
                    If Not IsNothing(MyLanList) Then
                        DstAddr = MyLanList.Name
                        DstAddrType = ZentaLia.Settings.DenyListInfo.TargetType.AdrList
                    Else
                        Continue For
                    End If


                    ' The pair links the LAN list and the service's "MikroBill_LinkedServices_"
                    ' list in both directions and is always enabled.
                    Dim AddrListIN = New DenyListInfo(DstAddr, DstAddrType, "MikroBill_LinkedServices_" & MyCustomInfo.Name, ZentaLia.Settings.DenyListInfo.TargetType.AdrList, False, True, "", "", GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), ZentaLia.Settings.DenyListInfo.ProtoAED.TCP, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 2, True)
                    AddrListIN.GlobalName = "TemporaryAccess_" & MyCustomInfo.Name & "1"
                    AddrListIN.Enabled = True
                    AddrListIN.OtherAction = 1

                    Dim AddrListOut = New DenyListInfo("MikroBill_LinkedServices_" & MyCustomInfo.Name, ZentaLia.Settings.DenyListInfo.TargetType.AdrList, DstAddr, DstAddrType, False, True, "", "", GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), ZentaLia.Settings.DenyListInfo.ProtoAED.TCP, New List(Of Long) From {{Me.Back_MT_Controller.Parent.MyConnection.GUID}}, "", 2, True)
                    AddrListOut.GlobalName = "TemporaryAccess_" & MyCustomInfo.Name & "2"
                    AddrListOut.Enabled = True
                    AddrListOut.OtherAction = 1

                    MyDeny.AddRange({AddrListIN,
                                 AddrListOut})
                End If
            Next


            For I As Integer = 0 To MyParams.DenyList.Count - 1
                ' OtherAction is set on the Clone result rather than on the entry stored in
                ' MyParams.DenyList.
                Dim MyDey As DenyListInfo = MyParams.DenyList(I).Clone()
                ' An entry qualifies if its LinkedToTik holds this connection's GUID or the fixed
                ' id 12211221122112.
                If MyDey.LinkedToTik.IndexOf(Me.Back_MT_Controller.Parent.MyConnection.GUID) >= 0 Or MyDey.LinkedToTik.IndexOf(12211221122112) >= 0 Then
                    If MyDey.Enabled Then
                        ' Disabled entries are left out; non-allow TCP entries, marked as web
                        ' blocks, get OtherAction 1 and every other entry gets 0.
                        If Not MyDey.AllowAction And MyDey.Proto = 6 Then 'WebBlock
                            MyDey.OtherAction = 1
                        Else
                            MyDey.OtherAction = 0
                        End If
                        MyDeny.Add(MyDey)
                    End If
                End If
            Next

            ' The MikroBill_Users pair and then the drop rules go after all specific entries, so
            ' the specific rules are matched first.
            MyDeny.AddRange({MikroBill_Users, MikroBill_Users_out})

            'Other
            MyDeny.AddRange(GetDenyRules())

            Dim FWFilterRuleDeleted = False
            Dim CountDeleted = 0
            Dim RemoveFasttrack = False
            ' API logging is turned off only for the print command, which avoids logging the full
            ' rule table.
            MyTik.TemporaryNoWriteAPIlogs = True
            MyTik.Send("/ip/firewall/filter/print", True)
            MyTik.TemporaryNoWriteAPIlogs = False
            RValue = MyTik.ReadToEnd(False, 0, False, False)

            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                Exit Sub
            End If


            ' Parses the raw print reply into MTRI records whose positions follow the router's
            ' rule order.
            Dim FW As List(Of MTRI) = GetMTRI(RValue, Nothing)
            ' Iterates backwards so RemoveAt does not shift entries not yet visited.
            For i As Integer = FW.Count - 1 To 0 Step -1
                If FW(i).Comment = "defconf: fasttrack" Then
                    ' The flag is set before the removal, so fasttrack removal and the reboot that
                    ' follows are tried at most once per connection.
                    If Not MyConnection.RebootedAfterDeleteFasttrack Then
                        MyConnection.RebootedAfterDeleteFasttrack = True
                        Dim request2 As New List(Of String)
                        request2.Add("/ip/firewall/filter/remove")
                        request2.Add("=numbers=" & FW(i).ID)
                        MyTik.Send3(request2)
                        RValue = MyTik.ReadToEnd(True, 0, False, False)

                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                            Exit Sub
                        End If

                        If RValue.Count > 0 Then
                            ' The reboot is only scheduled when the first reply line reports
                            ' "!done".
                            If RValue(0).Contains("!done") Then
                                RemoveFasttrack = True
                            End If
                        End If
                    End If
                    ' The fasttrack rule is dropped from the local list even when it stays on the
                    ' router, so later steps neither match nor move it.
                    FW.RemoveAt(i)
                ElseIf FW(i).Comment.StartsWith("defconf:") Then
                    Dim request2 As New List(Of String)
                    request2.Add("/ip/firewall/filter/remove")
                    request2.Add("=numbers=" & FW(i).ID)
                    MyTik.Send3(request2)
                    RValue = MyTik.ReadToEnd(True, 0, False, False)
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                        Exit Sub
                    End If
                    FW.RemoveAt(i)
                End If
            Next
            ' After a successful fasttrack removal the router is rebooted and this pass ends
            ' without syncing, so the next pass starts from the rebooted table.
            If RemoveFasttrack Then
                Dim request2 As New List(Of String)
                request2.Add("/system/reboot")
                MyTik.Send3(request2)
                RValue = MyTik.ReadToEnd(False, 0, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                    Exit Sub
                End If
                Exit Sub
            End If

            ' FW now holds the router rules minus the defconf entries, in router order, ready to
            ' be compared with MyDeny.
            ChekFWrules(MyDeny, FW, MyTik, MyConnection)

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs CheckFWRule for each desired rule that was matched to a router rule, using the position
    ''' recorded in Finded; rules created during this pass are not checked.
    ''' </summary>
    Public Sub CheckSetFWrules(MyDeny As List(Of DenyListInfo), FW As List(Of MTRI), Finded() As FindedInfo, MyTik As MikroTik, Myconnection As Connection)
        Try
            For i As Integer = 0 To Finded.Length - 1
                If Finded(i).Finded Then
                    Dim Dey = MyDeny(i)
                    Dim FWR = FW(Finded(i).Pos)
                    CheckFWRule(FWR, Dey, MyTik)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Syncs the managed block in three stages: clean up existing "MikroBILL_" rules, match them to
    ''' MyDeny by comment, then create or move rules until the block follows MyDeny order.
    ''' </summary>
    Public Sub ChekFWrules(MyDeny As List(Of DenyListInfo), FW As List(Of MTRI), MyTik As MikroTik, Myconnection As Connection)
        Try
recheck:
            ' Every rule whose comment starts with "MikroBILL_" is re-enabled if disabled, and
            ' duplicate comments are removed.
            For d As Integer = FW.Count - 1 To 0 Step -1
                If FW(d).Comment.StartsWith("MikroBILL_") Then
                    If FW(d).Disabled Then
                        Dim request As New List(Of String)
                        request.Add("/ip/firewall/filter/set")
                        request.Add("=numbers=" & FW(d).ID)
                        request.Add("=disabled=no")
                        MyTik.Send3(request)
                        MyTik.ReadToEnd(False, 0, False, False)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                            Exit Sub
                        End If
                    End If
                    For l As Integer = FW.Count - 1 To 0 Step -1
                        If d <> l Then
                            ' With two copies of one comment at indexes 3 and 5, the scan at index
                            ' 5 finds index 3, removes index 5 and starts over, leaving one copy.
                            If FW(d).Comment = FW(l).Comment Then
                                RemoveFWRule(FW(d).ID, MyTik)
                                FW.RemoveAt(d)
                                ' The whole scan restarts because RemoveAt shifted the indexes the
                                ' loops depend on.
                                GoTo recheck
                            End If

                        End If

                    Next

                End If
            Next

            Dim InsertRuleAfter As Integer = -1

            If Myconnection.OtherFirewall Then
                ' Scanning downward and overwriting each time leaves the lowest index of a managed
                ' rule, so with OtherFirewall the block starts where the first managed rule
                ' already sits.
                For d As Integer = FW.Count - 1 To 0 Step -1
                    If FW(d).Comment.StartsWith("MikroBILL_") Then
                        InsertRuleAfter = d
                    End If
                Next
            End If

            ' With no managed rule found, the block goes at the end of the table when
            ' OtherFirewall is set, otherwise at the top.
            If InsertRuleAfter < 0 Then InsertRuleAfter = If(Myconnection.OtherFirewall, FW.Count, 0)

            ' One slot per desired rule records whether it exists on the router, its current index
            ' (Pos) and its target index (DstPos).
            Dim Finded(MyDeny.Count - 1) As FindedInfo
            For i As Integer = 0 To Finded.Length - 1
                Finded(i) = New FindedInfo
            Next

            For d As Integer = FW.Count - 1 To 0 Step -1
                Dim FndRl As Integer = 0
                ' Expected comment is "MikroBILL_", then Name and "_" when Name is not empty, then
                ' GUID2; a Name "A" with GUID2 "5" gives "MikroBILL_A_5", an empty Name gives
                ' "MikroBILL_5". The first match in MyDeny wins.
                While FW(d).Comment <> "MikroBILL_" & If(MyDeny(FndRl).Name.Length > 0, MyDeny(FndRl).Name & "_", "") & MyDeny(FndRl).GUID2
                    FndRl += 1
                    If FndRl > MyDeny.Count - 1 Then Exit While
                End While
                If FndRl <= MyDeny.Count - 1 Then
                    Finded(FndRl).Finded = True
                    Finded(FndRl).Pos = d
                    Finded(FndRl).DstPos = FndRl + InsertRuleAfter
                Else
                    ' Managed rules that match no desired rule are removed; rules from other
                    ' sources, whose comments lack the prefix, are left in place.
                    If FW(d).Comment.StartsWith("MikroBILL_") Then
                        RemoveFWRule(FW(d).ID, MyTik)
                        FW.RemoveAt(d)
                        FndRl = 0
                        ' After a removal, every recorded Pos at or beyond the removed index moves
                        ' down by one to keep pointing at the same rule.
                        While FndRl <= Finded.Length - 1
                            If Finded(FndRl).Pos >= d Then
                                Finded(FndRl).Pos -= 1
                            End If
                            FndRl += 1
                        End While
                    End If

                End If
            Next


            'Add rules
            For I As Integer = 0 To Finded.Length - 1
                If Not Finded(I).Finded Then
                    If FW.Count > I + InsertRuleAfter Then
                        Dim DstID As String = "*0"
                        If FW.Count > I + InsertRuleAfter Then
                            DstID = FW(I + InsertRuleAfter).ID
                        Else
                            DstID = ""
                        End If
                        ' The new rule is created against the ID of the rule currently at its
                        ' target index, and a placeholder MTRI holding only the new ID is inserted
                        ' locally at that index.
                        Dim ID = CreateFWRule(MyDeny(I), Nothing, DstID, "", MyTik)
                        Dim MyF As New MTRI
                        MyF.ID = ID
                        FW.Insert(I + InsertRuleAfter, MyF)
                        For F As Integer = 0 To Finded.Length - 1
                            ' Recorded positions at or after the insertion point move up by one.
                            If Finded(F).Pos >= I + InsertRuleAfter Then Finded(F).Pos += 1
                        Next
                    Else
                        ' When the target index is past the end of the list, the rule is appended
                        ' on the router and locally.
                        Dim ID = CreateFWRule(MyDeny(I), Nothing, "", "", MyTik)
                        Dim MyF As New MTRI
                        MyF.ID = ID
                        FW.Add(MyF)
                    End If
                Else
                    ' A matched rule at the wrong index is moved on the router before the rule now
                    ' at its target, and the same move is applied to the local list.
                    If Finded(I).Pos <> I + InsertRuleAfter Then
                        MoveFWRule(FW(Finded(I).Pos).ID, FW(Finded(I).DstPos).ID, MyTik)
                        Dim Mrl = FW(Finded(I).Pos)
                        FW.Remove(Mrl)
                        FW.Insert(Finded(I).DstPos, Mrl)
                        Dim pos1, pos2 As Integer
                        Dim RUp As Boolean = False
                        If Finded(I).DstPos < Finded(I).Pos Then
                            RUp = True
                            pos1 = Finded(I).DstPos
                            pos2 = Finded(I).Pos
                        Else
                            pos1 = Finded(I).Pos
                            pos2 = Finded(I).DstPos
                        End If
                        ' Only indexes between the old and new position shift: a rule moved from 3
                        ' to 0 pushes the rules at 0, 1 and 2 to 1, 2 and 3, while a downward move
                        ' pulls the rules in range up by one.
                        For F As Integer = 0 To Finded.Length - 1
                            If Finded(F).Pos >= pos1 And Finded(F).Pos <= pos2 Then
                                If F = I Then
                                    Finded(I).Pos = I + InsertRuleAfter
                                Else
                                    If RUp Then
                                        Finded(F).Pos += 1
                                    Else
                                        Finded(F).Pos -= 1
                                    End If

                                End If
                            End If
                        Next
                    End If

                End If
            Next

            'Check Status
            CheckSetFWrules(MyDeny, FW, Finded, MyTik, Myconnection)

        Catch ex As Exception

            ' Errors are logged and not rethrown, so a failed sync leaves the router partly
            ' updated until the next pass.
            ErrorToLog(ex, "", False, False, False)
        End Try


    End Sub
    ''' <summary>
    ''' Removes one filter rule by its router ID and reads the reply; a lost connection is logged
    ''' and errors are logged, not raised to the caller.
    ''' </summary>
    Public Sub RemoveFWRule(ID As String, MyTik As MikroTik)
        Try
            Dim request As New List(Of String)
            request.Add("/ip/firewall/filter/remove")
            request.Add("=numbers=" & ID)
            MyTik.Send3(request)
            MyTik.ReadToEnd(False, 0, False, False)
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                Exit Sub
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sends a RouterOS move that places rule ID before DstID, then reads the reply; failures are
    ''' logged, not raised.
    ''' </summary>
    Public Sub MoveFWRule(ID As String, DstID As String, MyTik As MikroTik)
        Try
            Dim request As New List(Of String)
            request.Add("/ip/firewall/filter/move")
            request.Add("=numbers=" & ID)
            request.Add("=destination=" & DstID)
            MyTik.Send3(request)
            MyTik.ReadToEnd(False, 0, False, False)
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                Exit Sub
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
