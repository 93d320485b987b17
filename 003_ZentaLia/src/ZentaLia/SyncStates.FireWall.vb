' Keeps firewall filter rules on a router in step with the program's deny-list settings. It sends
' command word lists with Send3 and reads the answers with ReadToEnd. CheckFWRule compares a rule
' read from the router (MTRI) with a DenyListInfo entry. On the first difference it calls
' CreateFWRule, which overwrites that router rule by its ID. CreateFWRule builds an add or set
' command and returns the id parsed from the router's first reply line; before that, FWUnset
' clears attributes the router rule still holds but the entry no longer names. After each exchange
' the connection flag is checked, and a lost connection or a caught exception is logged and ends
' the call with an empty or default result.
Namespace ZentaLia
Partial Class SyncStates
#Region "FireWall Control"
    ''' <summary>
    ''' Decides whether router rule M still matches deny entry MyDeny and, if not, rewrites it in
    ''' place. Source, then destination, then protocol and ports are checked in that order, and the
    ''' first mismatch jumps to DoSet so later checks are skipped. If a string field on M is
    ''' Nothing, its Length call throws. A non-numeric AtAddr or ToAddr makes CLng throw. Either way
    ''' the Catch logs it and no update is sent.
    ''' </summary>
    Public Sub CheckFWRule(ByVal M As MTRI, ByVal MyDeny As Settings.DenyListInfo, ByVal MyTik As MikroTik)
        Try
            ' Entries with this GUID take the fixed-command path in CreateFWRule and are never
            ' compared or rewritten here.
            If MyDeny.GUID = 77777557777 Then Exit Sub
            Dim Required As Boolean = False
            Select Case MyDeny.AtType
                Case Settings.DenyListInfo.TargetType.AdrList
                    ' With SystemList set, AtAddr is itself the list name; otherwise it holds a
                    ' numeric GUID that is resolved to a LAN list. A router rule that also carries
                    ' a plain source address counts as a mismatch, since the entry targets only
                    ' the list.
                    If MyDeny.SystemList Then
                        Required = (M.src_address_list <> MyDeny.AtAddr Or M.src_address.Length > 0)
                    Else
                        Dim LLI As Settings.LanListInfo = FindLanIndexFromGUID2(CLng(MyDeny.AtAddr))
                        ' When the lookup finds nothing, Exit Select leaves Required False, so the
                        ' source is treated as matching and checking moves on.
                        If IsNothing(LLI) Then Exit Select
                        Required = (M.src_address_list <> LLI.Name Or M.src_address.Length > 0)
                    End If
                Case Settings.DenyListInfo.TargetType.AllAdr
                    ' All addresses means the router rule must carry neither a source address nor
                    ' a source list; either one being set forces an update.
                    Required = (M.src_address.Length > 0 Or M.src_address_list.Length > 0)
                Case Settings.DenyListInfo.TargetType.Tarif
                    Dim TI As Settings.TarifInfo = FindTarifIndexFromGUID(CLng(MyDeny.AtAddr))
                    If IsNothing(TI) Then Exit Select
                    Required = (M.src_address_list <> TI.LinkedAdrList Or M.src_address.Length > 0)
                Case Settings.DenyListInfo.TargetType.Group
                    Dim GI As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(MyDeny.AtAddr))
                    If IsNothing(GI) Then Exit Select
                    ' Example: a group named "Office" requires the router rule's source list to be
                    ' "MikroBILL_Group_Office" with no plain source address.
                    Required = (M.src_address_list <> "MikroBILL_Group_" & GI.Name Or M.src_address.Length > 0)
                Case Settings.DenyListInfo.TargetType.Service
                    Dim SI As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng(MyDeny.AtAddr))
                    If IsNothing(SI) Then Exit Select
                    Required = (M.src_address_list <> "MikroBill_LinkedServices_" & SI.Name Or M.src_address.Length > 0)
                Case Settings.DenyListInfo.TargetType.IPaddr
                    Required = (M.src_address <> MyDeny.AtAddr Or M.src_address_list.Length > 0)
                ' No src_address check is made for system targets, and a value outside the three
                ' known targets leaves Required False.
                Case Settings.DenyListInfo.TargetType.System
                    ' For system targets only the list name is compared, against the fixed MikroBill
                    ' user list that matches the target.
                    Select Case CLng(MyDeny.AtAddr)
                        Case Settings.DenyListInfo.SystemTarget.System_Acive_Users
                            Required = (M.src_address_list <> "MikroBill_Users")
                        Case Settings.DenyListInfo.SystemTarget.System_Inacive_Users
                            Required = (M.src_address_list <> "MikroBill_OFF_Users")
                        Case Settings.DenyListInfo.SystemTarget.System_All_Users
                            Required = (M.src_address_list <> "MikroBill_All_Users")
                    End Select
            End Select
            If Required Then GoTo DoSet
            ' Reached only when the source matched; the destination is tested the same way, using
            ' ToType, ToAddr and the dst_ fields.
            Select Case MyDeny.ToType
                Case Settings.DenyListInfo.TargetType.AdrList
                    If MyDeny.SystemList Then
                        Required = (M.dst_address_list <> MyDeny.ToAddr Or M.dst_address.Length > 0)
                    Else
                        Dim LLI As Settings.LanListInfo = FindLanIndexFromGUID2(CLng(MyDeny.ToAddr))
                        If IsNothing(LLI) Then Exit Select
                        Required = (M.dst_address_list <> LLI.Name Or M.dst_address.Length > 0)
                    End If
                Case Settings.DenyListInfo.TargetType.AllAdr
                    Required = (M.dst_address.Length > 0 Or M.dst_address_list.Length > 0)
                Case Settings.DenyListInfo.TargetType.Tarif
                    Dim TI As Settings.TarifInfo = FindTarifIndexFromGUID(CLng(MyDeny.ToAddr))
                    If IsNothing(TI) Then Exit Select
                    Required = (M.dst_address_list <> TI.LinkedAdrList Or M.dst_address.Length > 0)
                Case Settings.DenyListInfo.TargetType.Group
                    Dim GI As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(MyDeny.ToAddr))
                    If IsNothing(GI) Then Exit Select
                    Required = (M.dst_address_list <> "MikroBILL_Group_" & GI.Name Or M.dst_address.Length > 0)
                Case Settings.DenyListInfo.TargetType.Service
                    Dim SI As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng(MyDeny.ToAddr))
                    If IsNothing(SI) Then Exit Select
                    Required = (M.dst_address_list <> "MikroBill_LinkedServices_" & SI.Name Or M.dst_address.Length > 0)
                Case Settings.DenyListInfo.TargetType.IPaddr
                    Required = (M.dst_address <> MyDeny.ToAddr Or M.dst_address_list.Length > 0)
                Case Settings.DenyListInfo.TargetType.System
                    Select Case CLng(MyDeny.ToAddr)
                        Case Settings.DenyListInfo.SystemTarget.System_Acive_Users
                            Required = (M.dst_address_list <> "MikroBill_Users")
                        Case Settings.DenyListInfo.SystemTarget.System_Inacive_Users
                            Required = (M.dst_address_list <> "MikroBill_OFF_Users")
                        Case Settings.DenyListInfo.SystemTarget.System_All_Users
                            Required = (M.dst_address_list <> "MikroBill_All_Users")
                    End Select
            End Select
            If Required Then GoTo DoSet
            ' The router's protocol text is turned into a number by Core_Base.GetProtocolInd so it
            ' can be compared with Proto. Port strings are compared as exact text, so "80,443" and
            ' "443,80" count as different.
            Required = (MyDeny.Proto <> Core_Base.GetProtocolInd(M.Protocol) Or MyDeny.ToPorts <> M.dst_port Or MyDeny.AtPorts <> M.src_port)
            ' Everything matched, so the router rule is left as it is.
            If Not Required Then Exit Sub
DoSet:
            ' POS is empty so no place-before word is sent, and passing M.ID as SetToID makes
            ' CreateFWRule issue a set on the existing router rule instead of adding a new one.
            CreateFWRule(MyDeny, M, "", M.ID, MyTik)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds and sends one filter command for DenyRule. With SetToID empty it adds a rule, placed
    ''' before POS when POS is non-empty; otherwise it sets the rule with that id. M, when given, is
    ''' the router's current copy of the rule and is used only to decide which attributes to clear
    ''' with FWUnset. Returns the parsed id text, or an empty string on a lost connection, an
    ''' exception or an empty reply.
    ''' </summary>
    Protected Function CreateFWRule(ByVal DenyRule As Settings.DenyListInfo, ByVal M As MTRI, Optional ByVal POS As String = "*0",
                                    Optional ByVal SetToID As String = "", Optional ByVal MyTik As MikroTik = Nothing) As String
        Try
            ' This fallback matters because FWUnset and the Connected checks below use MyTik
            ' directly and would throw on Nothing.
            If IsNothing(MyTik) Then MyTik = Back_MT_Controller.Parent.MTik
            Dim SC As New List(Of String)
            ' Entries with this GUID always get the same fixed add command, whatever SetToID, M,
            ' targets, ports or action hold; only Name, GUID2 and POS change the words sent.
            If DenyRule.GUID = 77777557777 Then
                SC.Add("/ip/firewall/filter/add")
                SC.Add("=action=add-src-to-address-list")
                SC.Add("=chain=forward")
                SC.Add("=src-address-list=MikroBill_OFF_Users")
                SC.Add("=address-list=MikroBILL_BLOCKED_FLOOD")
                If POS.Length > 0 Then SC.Add("=place-before=" & POS)
                SC.Add("=address-list-timeout=3m")
                SC.Add("=connection-limit=35,32")
                SC.Add("=dst-port=80")
                SC.Add("=protocol=tcp")
                ' This comment always puts "_" after a non-empty Name. Name "Web" with GUID2 "abc"
                ' gives "MikroBILL_Web_abc". An empty Name gives "MikroBILL_abc".
                SC.Add("=comment=MikroBILL_" & If(String.IsNullOrEmpty(DenyRule.Name), "", DenyRule.Name & "_") & DenyRule.GUID2)
                ' The reply is read from whichever connection is set, and the first reply line, if
                ' there is one, supplies the returned id.
                Dim RetVal As String = ""
                If IsNothing(MyTik) Then
                    Back_MT_Controller.Parent.MTik.Send3(SC)
                    Dim ParserV As List(Of String) = Back_MT_Controller.Parent.MTik.ReadToEnd(True, 0L, False, False)
                    If Not Back_MT_Controller.Parent.MTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & Back_MT_Controller.Parent.MTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                        Return ""
                    End If
                    If ParserV.Count > 0 Then
                        RetVal = FindParams(ParserV(0), Nothing).Ret
                    End If
                Else
                    MyTik.Send3(SC)
                    Dim ParserV As List(Of String) = MyTik.ReadToEnd(True, 0L, False, False)
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                        Return ""
                    End If
                    If ParserV.Count > 0 Then
                        RetVal = FindParams(ParserV(0), Nothing).Ret
                    End If
                End If
                Return RetVal
            End If
            ' The router command takes a disabled flag, so Enabled is inverted: an enabled entry
            ' sends disabled=no.
            Dim DE As String = "no"
            If Not DenyRule.Enabled Then DE = "yes"
            ' An empty SetToID adds a new rule; otherwise the set addresses the existing rule
            ' through numbers=.
            If String.IsNullOrEmpty(SetToID) Then
                SC.Add("/ip/firewall/filter/add")
            Else
                SC.Add("/ip/firewall/filter/set")
                SC.Add("=numbers=" & SetToID)
            End If
            SC.Add("=disabled=" & DE)
            ' AllowAction takes priority over OtherAction. With AllowAction False and an
            ' OtherAction outside the three cases below, DA stays "accept".
            Dim DA As String = "accept"
            If Not DenyRule.AllowAction Then
                Select Case DenyRule.OtherAction
                    Case Settings.TarifInfo.DenyAction.Drop
                        DA = "drop"
                    Case Settings.TarifInfo.DenyAction.Reject_TCP_Reset
                        DA = "reject"
                        ' Each reject case adds its own reject-with reason here; the action word
                        ' itself is added once after the Select.
                        SC.Add("=reject-with=tcp-reset")
                    Case Settings.TarifInfo.DenyAction.Reject_ICMP_Unreachable
                        DA = "reject"
                        SC.Add("=reject-with=icmp-network-unreachable")
                End Select
            End If
            SC.Add("=action=" & DA)
            SC.Add("=chain=forward")
            ' When updating a router rule, ports it still holds but the entry leaves empty are
            ' cleared first, so the old port match does not survive the set below.
            If Not IsNothing(M) Then
                If Not String.IsNullOrEmpty(M.src_port) And String.IsNullOrEmpty(DenyRule.AtPorts) Then
                    FWUnset(M.ID, "src-port", MyTik)
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                        Return ""
                    End If
                End If
                If Not String.IsNullOrEmpty(M.dst_port) And String.IsNullOrEmpty(DenyRule.ToPorts) Then
                    FWUnset(M.ID, "dst-port", MyTik)
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                        Return ""
                    End If
                End If
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                    Return ""
                End If
            End If
            ' Proto 0 sends no protocol word at all. Ports are sent only for 6 and 17, the TCP and
            ' UDP protocol numbers; for any other protocol AtPorts and ToPorts are not sent.
            If Not DenyRule.Proto = 0 Then
                SC.Add("=protocol=" & DenyRule.Proto)
                If DenyRule.Proto = 6 Or DenyRule.Proto = 17 Then
                    If Not String.IsNullOrEmpty(DenyRule.AtPorts) Then SC.Add("=src-port=" & DenyRule.AtPorts)
                    If Not String.IsNullOrEmpty(DenyRule.ToPorts) Then SC.Add("=dst-port=" & DenyRule.ToPorts)
                End If
            End If
            ' Each source target kind adds at most one source word. When M is given, it also
            ' unsets the opposite kind of source match on the router, such as a plain src-address
            ' when a list is targeted.
            Select Case DenyRule.AtType
                Case Settings.DenyListInfo.TargetType.AdrList
                    If Not DenyRule.SystemList Then
                        ' If the GUID finds no LAN list, no source list word is sent.
                        Dim LLI As Settings.LanListInfo = FindLanIndexFromGUID2(CLng(DenyRule.AtAddr))
                        If Not IsNothing(LLI) Then
                            SC.Add("=src-address-list=" & LLI.Name)
                        End If
                    Else
                        SC.Add("=src-address-list=" & DenyRule.AtAddr)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                ' All addresses sends no source word and, on an existing rule, clears both the
                ' source address and the source list.
                Case Settings.DenyListInfo.TargetType.AllAdr
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                        If Not String.IsNullOrEmpty(M.src_address_list) Then
                            FWUnset(M.ID, "src-address-list", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.Tarif
                    Dim TI As Settings.TarifInfo = FindTarifIndexFromGUID(CLng(DenyRule.AtAddr))
                    If Not IsNothing(TI) Then
                        ' Tarif lists are named from NameToMangle, e.g. NameToMangle "Basic" gives
                        ' "MikroBILL_Tarif_Basic".
                        SC.Add("=src-address-list=MikroBILL_Tarif_" & TI.NameToMangle)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.Group
                    Dim GI As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(DenyRule.AtAddr))
                    If Not IsNothing(GI) Then
                        SC.Add("=src-address-list=MikroBILL_Group_" & GI.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.Service
                    Dim SI As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng(DenyRule.AtAddr))
                    If Not IsNothing(SI) Then
                        SC.Add("=src-address-list=MikroBill_LinkedServices_" & SI.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.IPaddr
                    ' A single address goes into src-address, and any source list on the router
                    ' rule is cleared.
                    SC.Add("=src-address=" & DenyRule.AtAddr)
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address_list) Then
                            FWUnset(M.ID, "src-address-list", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                ' System targets map to the same three fixed list names used in CheckFWRule.
                ' Nothing is unset on the router here, and an unknown value adds no word.
                Case Settings.DenyListInfo.TargetType.System
                    Dim AT As String = ""
                    Select Case CLng(DenyRule.AtAddr)
                        Case Settings.DenyListInfo.SystemTarget.System_Acive_Users
                            AT = "MikroBill_Users"
                        Case Settings.DenyListInfo.SystemTarget.System_Inacive_Users
                            AT = "MikroBill_OFF_Users"
                        Case Settings.DenyListInfo.SystemTarget.System_All_Users
                            AT = "MikroBill_All_Users"
                    End Select
                    If AT.Length > 0 Then
                        SC.Add("=src-address-list=" & AT)
                    End If
            End Select
            ' The destination part mirrors the source part case for case, using ToType, ToAddr and
            ' the dst- attributes.
            Select Case DenyRule.ToType
                Case Settings.DenyListInfo.TargetType.AdrList
                    If Not DenyRule.SystemList Then
                        Dim LLI As Settings.LanListInfo = FindLanIndexFromGUID2(CLng(DenyRule.ToAddr))
                        If Not IsNothing(LLI) Then
                            SC.Add("=dst-address-list=" & LLI.Name)
                        End If
                    Else
                        SC.Add("=dst-address-list=" & DenyRule.ToAddr)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.AllAdr
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                        If Not String.IsNullOrEmpty(M.dst_address_list) Then
                            FWUnset(M.ID, "dst-address-list", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.Tarif
                    Dim TI As Settings.TarifInfo = FindTarifIndexFromGUID(CLng(DenyRule.ToAddr))
                    If Not IsNothing(TI) Then
                        SC.Add("=dst-address-list=MikroBILL_Tarif_" & TI.NameToMangle)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.Group
                    Dim GI As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(DenyRule.ToAddr))
                    If Not IsNothing(GI) Then
                        SC.Add("=dst-address-list=MikroBILL_Group_" & GI.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.Service
                    Dim SI As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng(DenyRule.ToAddr))
                    If Not IsNothing(SI) Then
                        SC.Add("=dst-address-list=MikroBill_LinkedServices_" & SI.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.IPaddr
                    SC.Add("=dst-address=" & DenyRule.ToAddr)
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address_list) Then
                            FWUnset(M.ID, "dst-address-list", MyTik)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case Settings.DenyListInfo.TargetType.System
                    Dim AT As String = ""
                    Select Case CLng(DenyRule.ToAddr)
                        Case Settings.DenyListInfo.SystemTarget.System_Acive_Users
                            AT = "MikroBill_Users"
                        Case Settings.DenyListInfo.SystemTarget.System_Inacive_Users
                            AT = "MikroBill_OFF_Users"
                        Case Settings.DenyListInfo.SystemTarget.System_All_Users
                            AT = "MikroBill_All_Users"
                    End Select
                    If AT.Length > 0 Then
                        SC.Add("=dst-address-list=" & AT)
                    End If
            End Select
            ' For TCP or UDP entries, a port present on the router rule but empty in the entry
            ' triggers FWUnset for that port.
            If DenyRule.Proto = 6 Or DenyRule.Proto = 17 Then
                If Not IsNothing(M) Then
                    If Not String.IsNullOrEmpty(M.dst_port) And String.IsNullOrEmpty(DenyRule.ToPorts) Then
                        FWUnset(M.ID, "dst-port", MyTik)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                            Return ""
                        End If
                    End If
                    If Not String.IsNullOrEmpty(M.src_port) And String.IsNullOrEmpty(DenyRule.AtPorts) Then
                        FWUnset(M.ID, "src-port", MyTik)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                            Return ""
                        End If
                    End If
                End If
            End If
            ' POS goes after all match words; CheckFWRule passes an empty POS, so its updates
            ' never move the rule.
            If POS.Length > 0 Then SC.Add("=place-before=" & POS)
            ' The "_" separator is added only when both Name and GUID2 are non-empty. Name "Web"
            ' with an empty GUID2 gives "MikroBILL_Web". An empty Name with GUID2 "abc" gives
            ' "MikroBILL_abc".
            SC.Add("=comment=MikroBILL_" & If(String.IsNullOrEmpty(DenyRule.Name), "", DenyRule.Name & If(DenyRule.GUID2.Length > 0, "_", "")) & DenyRule.GUID2)
            ' The reply is read in full, and FindParams parses its first line; that Ret value is
            ' returned as the rule id.
            Dim NewId As String = ""
            If IsNothing(MyTik) Then
                Back_MT_Controller.Parent.MTik.Send3(SC)
                Dim ParserV As List(Of String) = Back_MT_Controller.Parent.MTik.ReadToEnd(True, 0L, False, False)
                If Not Back_MT_Controller.Parent.MTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & Back_MT_Controller.Parent.MTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                    Return ""
                End If
                If ParserV.Count > 0 Then
                    NewId = FindParams(ParserV(0), Nothing).Ret
                End If
            Else
                MyTik.Send3(SC)
                Dim ParserV As List(Of String) = MyTik.ReadToEnd(True, 0L, False, False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                    Return ""
                End If
                If ParserV.Count > 0 Then
                    NewId = FindParams(ParserV(0), Nothing).Ret
                End If
            End If
            ' Clearing the protocol runs only after the command was sent, and only when the entry
            ' has no protocol but the router rule has one. A lost connection at this point returns
            ' empty even though the command was already sent.
            If DenyRule.Proto = 0 Then
                If Not IsNothing(M) Then
                    If Not String.IsNullOrEmpty(M.Protocol) Then
                        FWUnset(M.ID, "protocol", MyTik)
                        If Not MyTik.Connected Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                            Return ""
                        End If
                    End If
                End If
            End If
            Return NewId
        Catch ex As Exception
            ' Any exception is logged and the function falls through to return an empty string.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Removes one attribute, named in router terms such as "src-port", from the filter rule with
    ''' this id. The reply is read but not inspected. A lost connection or an exception is only
    ''' logged and nothing is reported back, so callers check MyTik.Connected themselves.
    ''' </summary>
    Public Sub FWUnset(ID As String, value_name As String, MyTik As MikroTik)
        Try
            Dim SC As New List(Of String)
            SC.Add("/ip/firewall/filter/unset")
            SC.Add("=.id=" & ID)
            SC.Add("=value-name=" & value_name)
            MyTik.Send3(SC)
            Dim ParserV As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                Return
            End If
            Dim RetVal As String = ""
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    'Проверяет наличие необходимых элементов FireWall и при неоходимости создает
    Public Function ProcessFireWall(ByVal FireWallData As List(Of MTRI), ByVal MyTik As MikroTik, ByVal MyConnection As Settings.Connection) As Boolean
        Try
            ' The global NO_FIREWALL switch is the only path that returns False. A connection with
            ' UseFirewall off, a finished CREATE_DENY call and a caught exception all return True.
            If NO_FIREWALL Then
                Return False
            End If
            If Not MyConnection.UseFirewall Then
                Return True
            End If
            ' The deny-rule work is handed to CREATE_DENY with the same router connection and
            ' connection settings.
            CREATE_DENY(MyTik, MyConnection)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Deletes the NAT rule with this id on the router. The reply is read and discarded, and a lost
    ''' connection or exception is only logged, so the caller gets no sign of failure.
    ''' </summary>
    Public Sub RemoveNATrule(ByVal ID As String, ByVal MyTik As MikroTik)
        Try
            Dim SC As New List(Of String)
            SC.Add("/ip/firewall/nat/remove")
            SC.Add("=numbers=" & ID)
            MyTik.Send3(SC)
            MyTik.ReadToEnd(False, 0L, False, False)
            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & vbNewLine & GetStackTrace(), False)
                Return
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region
End Class
End Namespace
