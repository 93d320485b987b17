' Keeps the router's forward-chain filter rules in line with the deny-list entries held by the
' program. CheckFWRule compares one router rule (MTRI) with its DenyListInfo entry: source first,
' then destination, then protocol and ports. On any difference it calls CreateFWRule with the
' rule's ID, so the rule is rewritten in place. CreateFWRule builds the API word list for an add
' or a set, clears with FWUnset the fields the entry no longer uses, sends the list and returns
' the Ret value parsed from the first reply. Every router call is followed by a Connected check
' that logs and returns early, and each method catches and logs its own exceptions.
Imports EldaTor.Settings

Namespace ZentaLia
Partial Class SyncStates

''' <summary>
''' Decides whether router rule M has drifted from deny entry MyDeny and, if so, rewrites it.
''' DoCreate starts False, and each later stage runs only while it is still False, so the first
''' difference found is enough. A list-type target counts as changed when the list name differs or M
''' still carries a plain address. A target whose lookup returns Nothing leaves that stage
''' unchanged.
''' </summary>
Public Sub CheckFWRule(ByVal M As MTRI, ByVal MyDeny As DenyListInfo, ByVal MyTik As MikroTik)
        Try
            ' The fixed-rule GUID is skipped here because CreateFWRule builds that rule from
            ' constants rather than from the entry's targets, so there is nothing to compare.
            If MyDeny.GUID = 77777557777 Then Return
            Dim DoCreate = False
            'check for changes in source
            Select Case MyDeny.AtType
                ' For an AdrList target, SystemList means AtAddr already is the router list name.
                ' Otherwise AtAddr is a GUID2 that is looked up to a LanListInfo, whose Name is
                ' the list.
                Case DenyListInfo.TargetType.AdrList
                    If MyDeny.SystemList Then
                        ' .Length is read on M's address fields, so they must not be Nothing. If
                        ' one is, the Catch logs the exception and no update is sent.
                        DoCreate = (M.src_address_list <> MyDeny.AtAddr) Or (M.src_address.Length > 0)
                    Else
                        Dim tMyDeny As LanListInfo = FindIndexCore.FindLanIndexFromGUID2(MyDeny.AtAddr)
                        If Not IsNothing(tMyDeny) Then
                            DoCreate = (M.src_address_list <> tMyDeny.Name) Or (M.src_address.Length > 0)
                        End If
                    End If
                ' AllAdr means no source restriction, so any source address or source list left on
                ' M counts as a change.
                Case DenyListInfo.TargetType.AllAdr
                    DoCreate = (M.src_address.Length > 0) Or (M.src_address_list.Length > 0)
                Case DenyListInfo.TargetType.Tarif
                    Dim tMyDeny As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyDeny.AtAddr)
                    If Not IsNothing(tMyDeny) Then
                        DoCreate = (M.src_address_list <> tMyDeny.LinkedAdrList) Or (M.src_address.Length > 0)
                    End If
                Case DenyListInfo.TargetType.Group
                    Dim tMyDeny As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(MyDeny.AtAddr)
                    If Not IsNothing(tMyDeny) Then
                        ' Group and service lists on the router carry a fixed prefix followed by
                        ' the looked-up Name. For example, a group named Staff maps to
                        ' EldaTor_Group_Staff.
                        DoCreate = (M.src_address_list <> "EldaTor_Group_" & tMyDeny.Name) Or (M.src_address.Length > 0)
                    End If
                Case DenyListInfo.TargetType.Service
                    Dim tMyDeny As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(MyDeny.AtAddr)
                    If Not IsNothing(tMyDeny) Then
                        DoCreate = (M.src_address_list <> "EldaTor_LinkedServices_" & tMyDeny.Name) Or (M.src_address.Length > 0)
                    End If
                Case DenyListInfo.TargetType.IPaddr
                    ' IPaddr is the reverse of the list cases: the address must equal AtAddr, and
                    ' any source list on M counts as a change.
                    DoCreate = (M.src_address <> MyDeny.AtAddr) Or (M.src_address_list.Length > 0)
                ' System targets compare only the list name, so a leftover src_address on M does
                ' not count as a change here. An AtAddr outside the three known SystemListName
                ' members leaves DoCreate False.
                Case DenyListInfo.TargetType.System
                    Select Case CType(MyDeny.AtAddr, DenyListInfo.SystemListName)
                        Case DenyListInfo.SystemListName.ActiveUsers
                            DoCreate = (M.src_address_list <> "EldaTor_Users")
                        Case DenyListInfo.SystemListName.DisabledUsers
                            DoCreate = (M.src_address_list <> "EldaTor_OFF_Users")
                        Case DenyListInfo.SystemListName.AllUsers
                            DoCreate = (M.src_address_list <> "EldaTor_All_Users")
                    End Select
            End Select
            If Not DoCreate Then
                'check for changes in destination
                Select Case MyDeny.ToType
                    Case DenyListInfo.TargetType.AdrList
                        If MyDeny.SystemList Then
                            DoCreate = (M.dst_address_list <> MyDeny.ToAddr) Or (M.dst_address.Length > 0)
                        Else
                            Dim tMyDeny As LanListInfo = FindIndexCore.FindLanIndexFromGUID2(MyDeny.ToAddr)
                            If Not IsNothing(tMyDeny) Then
                                DoCreate = (M.dst_address_list <> tMyDeny.Name) Or (M.dst_address.Length > 0)
                            End If
                        End If
                    Case DenyListInfo.TargetType.AllAdr
                        DoCreate = (M.dst_address.Length > 0) Or (M.dst_address_list.Length > 0)
                    Case DenyListInfo.TargetType.Tarif
                        Dim tMyDeny As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyDeny.ToAddr)
                        If Not IsNothing(tMyDeny) Then
                            DoCreate = (M.dst_address_list <> tMyDeny.LinkedAdrList) Or (M.dst_address.Length > 0)
                        End If
                    Case DenyListInfo.TargetType.Group
                        Dim tMyDeny As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(MyDeny.ToAddr)
                        If Not IsNothing(tMyDeny) Then
                            DoCreate = (M.dst_address_list <> "EldaTor_Group_" & tMyDeny.Name) Or (M.dst_address.Length > 0)
                        End If
                    Case DenyListInfo.TargetType.Service
                        Dim tMyDeny As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(MyDeny.ToAddr)
                        If Not IsNothing(tMyDeny) Then
                            DoCreate = (M.dst_address_list <> "EldaTor_LinkedServices_" & tMyDeny.Name) Or (M.dst_address.Length > 0)
                        End If
                    Case DenyListInfo.TargetType.IPaddr
                        DoCreate = (M.dst_address <> MyDeny.ToAddr) Or (M.dst_address_list.Length > 0)
                    Case DenyListInfo.TargetType.System
                        ' As on the source side, a ToAddr matching none of the three list names
                        ' leaves DoCreate False.
                        Select Case CType(MyDeny.ToAddr, DenyListInfo.SystemListName)
                            Case DenyListInfo.SystemListName.ActiveUsers
                                DoCreate = (M.dst_address_list <> "EldaTor_Users")
                            Case DenyListInfo.SystemListName.DisabledUsers
                                DoCreate = (M.dst_address_list <> "EldaTor_OFF_Users")
                            Case DenyListInfo.SystemListName.AllUsers
                                DoCreate = (M.dst_address_list <> "EldaTor_All_Users")
                        End Select
                End Select
            End If
            If Not DoCreate Then
                ' Protocol is compared as an index: M.Protocol text goes through
                ' Core_Base.GetProtocolInd before it is matched with MyDeny.Proto. Ports are
                ' compared as plain strings. So ToPorts "80" against dst_port "443" sets DoCreate,
                ' and so does "80,443" against "443,80".
                DoCreate = (MyDeny.Proto <> Core_Base.GetProtocolInd(M.Protocol)) Or (MyDeny.ToPorts <> M.dst_port) Or (MyDeny.AtPorts <> M.src_port)
            End If
            If DoCreate Then
                ' POS is passed empty, so no place-before is sent. SetToID is M.ID, so
                ' CreateFWRule issues a set on the existing rule instead of adding a new one. The
                ' returned value is not used here.
                CreateFWRule(MyDeny, M, "", M.ID, MyTik)
            End If

        Catch ex As Exception : Core_Base.ErrorToLog(ex, "", False, False, False) : End Try
    End Sub
    ''' <summary>
    ''' Builds and sends one /ip/firewall/filter command for DenyRule: an add when SetToID is empty,
    ''' otherwise a set on that rule ID. When M, the rule as the router holds it, is given, fields
    ''' the entry no longer uses are removed from rule M.ID with FWUnset. Returns the Ret value
    ''' parsed from the first reply, or an empty string when there is no reply, the connection drops
    ''' or an exception is caught.
    ''' </summary>
    Protected Function CreateFWRule(ByVal DenyRule As DenyListInfo, ByVal M As MTRI, Optional ByVal POS As String = "*0", Optional ByVal SetToID As String = "", Optional ByVal MyTik As MikroTik = Nothing) As String
        Try
            ' Falling back to the shared connection here also gives the FWUnset calls below, which
            ' use MyTik directly, a connection to work with.
            If IsNothing(MyTik) Then MyTik = Back_MT_Controller.Parent.MTik
            ' A collects the API words in order, the command path first and then =name=value
            ' attributes, and is sent in a single Send3 call.
            Dim A As New List(Of String)
            Dim RuleIsDisabled As String
            Dim TargetAction As String

            ' This GUID gets a fixed rule. It is always an add, whatever SetToID holds. It puts
            ' sources from EldaTor_OFF_Users that match tcp port 80 into EldaTor_BLOCKED_FLOOD for
            ' 3 minutes.
            If DenyRule.GUID = 77777557777 Then
                A.Add("/ip/firewall/filter/add")
                A.Add("=action=add-src-to-address-list")
                A.Add("=chain=forward")
                A.Add("=src-address-list=EldaTor_OFF_Users")
                A.Add("=address-list=EldaTor_BLOCKED_FLOOD")
                ' POS is checked only for length, so the default "*0" still adds a place-before,
                ' while an empty POS sends none.
                If POS.Length > 0 Then A.Add("=place-before=" & POS)
                A.Add("=address-list-timeout=3m")
                A.Add("=connection-limit=35,32")
                A.Add("=dst-port=80")
                A.Add("=protocol=tcp")
                ' Unlike the general comment format further down, a non-empty Name is always
                ' followed by "_" here. So Name "Flood" with an empty GUID2 gives
                ' "EldaTor_Flood_".
                A.Add("=comment=EldaTor_" & If(String.IsNullOrEmpty(DenyRule.Name), "", DenyRule.Name & "_") & DenyRule.GUID2)
                Dim ret = ""
                ' With no MyTik, the shared Back_MT_Controller.Parent.MTik connection is used.
                If Not IsNothing(MyTik) Then
                    MyTik.Send3(A)
                    Dim RET2 = MyTik.ReadToEnd(True, 0L, False, False)
                    ' A lost connection returns the same empty string as a missing reply, so
                    ' callers cannot tell the two apart.
                    If Not MyTik.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Return ""
                    End If
                    ' Only the first reply sentence is parsed, and its Ret value becomes the
                    ' function result.
                    If RET2.Count > 0 Then ret = MTstackF.FindParams(RET2(0), Nothing).Ret
                Else
                    Back_MT_Controller.Parent.MTik.Send3(A)
                    Dim RET2 = Back_MT_Controller.Parent.MTik.ReadToEnd(True, 0L, False, False)
                    If Not Back_MT_Controller.Parent.MTik.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & Back_MT_Controller.Parent.MTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Return ""
                    End If
                    If RET2.Count > 0 Then ret = MTstackF.FindParams(RET2(0), Nothing).Ret
                End If

                Return ret
            End If

            RuleIsDisabled = "no"
            ' A disabled entry is still written to the router, with disabled=yes, rather than
            ' being left out.
            If DenyRule.Enabled = False Then RuleIsDisabled = "yes"
            ' SetToID is sent as the numbers argument of a set. CheckFWRule fills it with M.ID,
            ' and an empty value turns the command into an add.
            If String.IsNullOrEmpty(SetToID) Then
                A.Add("/ip/firewall/filter/add")
            Else
                A.Add("/ip/firewall/filter/set")
                A.Add("=numbers=" & SetToID)
            End If
            A.Add("=disabled=" & RuleIsDisabled)
            TargetAction = "accept"
            ' AllowAction True gives accept. Otherwise OtherAction picks the action: 0 is drop, 1
            ' is reject with tcp-reset and 2 is reject with icmp-network-unreachable. Any other
            ' value leaves the action at accept.
            If DenyRule.AllowAction = False Then
                Select Case DenyRule.OtherAction
                    Case 0
                        TargetAction = "drop"
                    Case 1
                        TargetAction = "reject"
                        A.Add("=reject-with=tcp-reset")
                    Case 2
                        TargetAction = "reject"
                        A.Add("=reject-with=icmp-network-unreachable")
                End Select
            End If
            A.Add("=action=" & TargetAction)
            A.Add("=chain=forward")
            ' These FWUnset calls go to the router at once on rule M.ID, before the command in A
            ' is sent. A failure later on therefore leaves the rule with those fields already
            ' removed. Here a port is cleared from M when the entry has no port of that kind.
            If Not IsNothing(M) Then
                If Not String.IsNullOrEmpty(M.src_port) And String.IsNullOrEmpty(DenyRule.AtPorts) Then
                    FWUnset(M.ID, "src-port", MyTik)
                    If Not MyTik.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Return ""
                    End If
                End If
                If Not String.IsNullOrEmpty(M.dst_port) And String.IsNullOrEmpty(DenyRule.ToPorts) Then
                    FWUnset(M.ID, "dst-port", MyTik)
                    If Not MyTik.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Return ""
                    End If
                End If
                If Not MyTik.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return ""
                End If
            End If
            ' Proto is sent as a number. 6 and 17 are the IP protocol numbers of TCP and UDP, and
            ' they are the only protocols for which ports are sent. With Proto 0, no protocol is
            ' sent, and a protocol on M is cleared after the main command.
            If DenyRule.Proto <> 0 Then
                A.Add("=protocol=" & DenyRule.Proto)
                If DenyRule.Proto = 6 Or DenyRule.Proto = 17 Then
                    If Not String.IsNullOrEmpty(DenyRule.AtPorts) Then A.Add("=src-port=" & DenyRule.AtPorts)
                    If Not String.IsNullOrEmpty(DenyRule.ToPorts) Then A.Add("=dst-port=" & DenyRule.ToPorts)
                End If
            End If
            ' Each source type adds its own match field and clears the competing field on M: list
            ' types clear src-address, and IPaddr clears src-address-list.
            Select Case DenyRule.AtType
                Case DenyListInfo.TargetType.AdrList
                    ' If the GUID2 lookup fails, no src-address-list is added, but src-address on
                    ' M is still cleared.
                    If Not DenyRule.SystemList Then
                        Dim MyDeny As LanListInfo = FindIndexCore.FindLanIndexFromGUID2(DenyRule.AtAddr)
                        If Not IsNothing(MyDeny) Then
                            A.Add("=src-address-list=" & MyDeny.Name)
                        End If
                    Else
                        A.Add("=src-address-list=" & DenyRule.AtAddr)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                ' AllAdr adds no source match, so the rule applies to any source. Both source
                ' fields left on M are cleared.
                Case DenyListInfo.TargetType.AllAdr
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                        If Not String.IsNullOrEmpty(M.src_address_list) Then
                            FWUnset(M.ID, "src-address-list", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.Tarif
                    Dim MyDeny As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(DenyRule.AtAddr)
                    If Not IsNothing(MyDeny) Then
                        ' Tariff lists are named from NameToMangle with the prefix
                        ' "EldaTor_Tarif_". This is not the LinkedAdrList that CheckFWRule
                        ' compares against.
                        A.Add("=src-address-list=EldaTor_Tarif_" & MyDeny.NameToMangle)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.Group
                    Dim MyDeny As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(DenyRule.AtAddr)
                    If Not IsNothing(MyDeny) Then
                        A.Add("=src-address-list=EldaTor_Group_" & MyDeny.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.Service
                    Dim MyDeny As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(DenyRule.AtAddr)
                    If Not IsNothing(MyDeny) Then
                        A.Add("=src-address-list=EldaTor_LinkedServices_" & MyDeny.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address) Then
                            FWUnset(M.ID, "src-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                ' AtAddr is sent unchanged as src-address, and a source list left on M is cleared.
                Case DenyListInfo.TargetType.IPaddr
                    A.Add("=src-address=" & DenyRule.AtAddr)
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.src_address_list) Then
                            FWUnset(M.ID, "src-address-list", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                ' System sources add only the list name, and src-address on M is not cleared here.
                ' An unknown SystemListName adds no source match at all.
                Case DenyListInfo.TargetType.System
                    Dim TargetList As String = ""
                    Select Case CType(DenyRule.AtAddr, DenyListInfo.SystemListName)
                        Case DenyListInfo.SystemListName.ActiveUsers
                            TargetList = "EldaTor_Users"
                        Case DenyListInfo.SystemListName.DisabledUsers
                            TargetList = "EldaTor_OFF_Users"
                        Case DenyListInfo.SystemListName.AllUsers
                            TargetList = "EldaTor_All_Users"
                    End Select
                    If TargetList.Length > 0 Then A.Add("=src-address-list=" & TargetList)
            End Select
            ' Destination handling mirrors the source block, using ToType, ToAddr and the dst-
            ' fields of M.
            Select Case DenyRule.ToType
                Case DenyListInfo.TargetType.AdrList
                    If Not DenyRule.SystemList Then
                        Dim MyDeny As LanListInfo = FindIndexCore.FindLanIndexFromGUID2(DenyRule.ToAddr)
                        If Not IsNothing(MyDeny) Then
                            A.Add("=dst-address-list=" & MyDeny.Name)
                        End If
                    Else
                        A.Add("=dst-address-list=" & DenyRule.ToAddr)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.AllAdr
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                        If Not String.IsNullOrEmpty(M.dst_address_list) Then
                            FWUnset(M.ID, "dst-address-list", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.Tarif
                    Dim MyDeny As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(DenyRule.ToAddr)
                    If Not IsNothing(MyDeny) Then
                        A.Add("=dst-address-list=EldaTor_Tarif_" & MyDeny.NameToMangle)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.Group
                    Dim MyDeny As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(DenyRule.ToAddr)
                    If Not IsNothing(MyDeny) Then
                        A.Add("=dst-address-list=EldaTor_Group_" & MyDeny.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.Service
                    Dim MyDeny As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(DenyRule.ToAddr)
                    If Not IsNothing(MyDeny) Then
                        A.Add("=dst-address-list=EldaTor_LinkedServices_" & MyDeny.Name)
                    End If
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address) Then
                            FWUnset(M.ID, "dst-address", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                Case DenyListInfo.TargetType.IPaddr
                    A.Add("=dst-address=" & DenyRule.ToAddr)
                    If Not IsNothing(M) Then
                        If Not String.IsNullOrEmpty(M.dst_address_list) Then
                            FWUnset(M.ID, "dst-address-list", MyTik)
                            If Not MyTik.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Return ""
                            End If
                        End If
                    End If
                ' As for sources, System destinations add only the list name and never clear
                ' dst-address on M.
                Case DenyListInfo.TargetType.System
                    Dim TargetList As String = ""
                    Select Case CType(DenyRule.ToAddr, DenyListInfo.SystemListName)
                        Case DenyListInfo.SystemListName.ActiveUsers
                            TargetList = "EldaTor_Users"
                        Case DenyListInfo.SystemListName.DisabledUsers
                            TargetList = "EldaTor_OFF_Users"
                        Case DenyListInfo.SystemListName.AllUsers
                            TargetList = "EldaTor_All_Users"
                    End Select
                    If TargetList.Length > 0 Then A.Add("=dst-address-list=" & TargetList)
            End Select
            ' For TCP and UDP entries, the port clears made near the start of the method are
            ' repeated, destination first, with the same conditions.
            If DenyRule.Proto = 6 Or DenyRule.Proto = 17 Then
                If Not IsNothing(M) Then
                    If Not String.IsNullOrEmpty(M.dst_port) And String.IsNullOrEmpty(DenyRule.ToPorts) Then
                        FWUnset(M.ID, "dst-port", MyTik)
                        If Not MyTik.Connected Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                            Return ""
                        End If
                    End If
                    If Not String.IsNullOrEmpty(M.src_port) And String.IsNullOrEmpty(DenyRule.AtPorts) Then
                        FWUnset(M.ID, "src-port", MyTik)
                        If Not MyTik.Connected Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                            Return ""
                        End If
                    End If
                End If
            End If
            ' POS defaults to "*0". Callers pass an empty POS to omit place-before, as CheckFWRule
            ' does for its set.
            If POS.Length > 0 Then A.Add("=place-before=" & POS)
            ' Comment format: Name "Block" with GUID2 "7f" gives "EldaTor_Block_7f". An empty Name
            ' gives "EldaTor_7f", and an empty GUID2 gives "EldaTor_Block" with no trailing "_".
            A.Add("=comment=EldaTor_" & If(String.IsNullOrEmpty(DenyRule.Name), "", DenyRule.Name & If(DenyRule.GUID2.Length > 0, "_", "")) & DenyRule.GUID2)
            Dim ret1 = ""
            ' The main command is sent only after all the FWUnset calls above have completed on
            ' M.ID.
            If Not IsNothing(MyTik) Then
                MyTik.Send3(A)
                Dim RET = MyTik.ReadToEnd(True, 0L, False, False)
                If Not MyTik.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return ""
                End If
                If RET.Count > 0 Then ret1 = MTstackF.FindParams(RET(0), Nothing).Ret
            Else
                Back_MT_Controller.Parent.MTik.Send3(A)
                Dim RET = Back_MT_Controller.Parent.MTik.ReadToEnd(True, 0L, False, False)
                If Not Back_MT_Controller.Parent.MTik.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & Back_MT_Controller.Parent.MTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return ""
                End If
                If RET.Count > 0 Then ret1 = MTstackF.FindParams(RET(0), Nothing).Ret
            End If

            ' Protocol is cleared only after the main command has been sent, and only when the
            ' entry has no protocol and M has one.
            If DenyRule.Proto = 0 Then
                If Not IsNothing(M) Then
                    If Not String.IsNullOrEmpty(M.Protocol) Then
                        FWUnset(M.ID, "protocol", MyTik)
                        If Not MyTik.Connected Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                            Return ""
                        End If
                    End If
                End If
            End If
            Return ret1
        Catch ex As Exception : Core_Base.ErrorToLog(ex, "", False, False, False) : End Try
        ' Reached only when an exception was caught. The caller gets the same empty string as on a
        ' lost connection.
        Return ""
    End Function
    ''' <summary>
    ''' Removes one property, named by value_name such as "dst-port", from filter rule ID, so the
    ''' rule no longer matches on it. MyTik is used as given, so callers must pass a live
    ''' connection. Success is not checked, and only a lost connection is logged.
    ''' </summary>
    Public Sub FWUnset(ByVal ID As String, ByVal value_name As String, ByVal MyTik As MikroTik)
        Try
            Dim a As New List(Of String)
            a.Add("/ip/firewall/filter/unset")
            a.Add("=.id=" & ID)
            a.Add("=value-name=" & value_name)
            MyTik.Send3(a)
            Dim ret = MyTik.ReadToEnd(False, 0L, False, False)
            If Not MyTik.Connected Then
                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                Return
            End If
            Dim Ret1 = ""
        Catch ex As Exception : Core_Base.ErrorToLog(ex, "", False, False, False) : End Try
    End Sub
    ''' <summary>
    ''' Returns False only when firewall handling is switched off globally through
    ''' Core_Base.NO_FIREWALL. A connection with UseFirewall off returns True without touching the
    ''' router. True is also returned after CREATE_DENY runs or throws, since the Catch falls
    ''' through to the final Return.
    ''' </summary>
    Public Function ProcessFireWall(ByVal FireWallData As List(Of MTRI), ByVal MyTik As MikroTik, ByVal MyConnection As Connection) As Boolean
        Try
            If Core_Base.NO_FIREWALL Then Return False
            If Not MyConnection.UseFirewall Then Return True
            CREATE_DENY(MyTik, MyConnection)
        Catch ex As Exception : Core_Base.ErrorToLog(ex, "", False, False, False) : End Try
        Return True
    End Function
    ''' <summary>
    ''' Deletes one rule from /ip/firewall/nat by its ID. The reply is read and not inspected, and
    ''' only a lost connection is logged.
    ''' </summary>
    Public Sub RemoveNATrule(ByVal ID As String, ByVal MyTik As MikroTik)
        Try
            Dim a As New List(Of String)
            a.Add("/ip/firewall/nat/remove")
            a.Add("=numbers=" & ID)
            MyTik.Send3(a)
            MyTik.ReadToEnd(False, 0L, False, False)
            If Not MyTik.Connected Then
                Core_Base.WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                Return
            End If
        Catch ex As Exception : Core_Base.ErrorToLog(ex, "", False, False, False) : End Try
    End Sub

End Class
End Namespace
