' Builds RouterOS firewall mangle rules and prunes queue types for the billing sync.
' GetMangleForBallance, GetMangleForGroup and GetMangleForTariff each turn a balancing interface,
' a group or a tariff into a MangleInfo, with chain, address lists, marks and comment built from
' fixed name patterns. CreateMangleRule sends such a MangleInfo over a MikroTik connection, either
' as a new rule or as a set on an existing one. MoveMangleRule sends its command straight away.
' RemoveMangleRule and ManageQueueTypes only queue raw remove sentences for later sending;
' ManageQueueTypes sends its own queue through ProcessDelayed at its end. Each method logs
' exceptions from its Try block, and the three builders then return Nothing.
Namespace ZentaLia
Partial Friend Class SyncStates
    ''' <summary>
    ''' Returns a prerouting rule for one balancing interface, chosen by GetMangleForBallanceInfo_.
    ''' Any other enum value leaves the Select without a match and falls through to Return Nothing.
    ''' </summary>
    Public Function GetMangleForBallance(InterfaceName As String, GetMangleForBallanceInfo_ As GetMangleForBallanceInfo) As MangleInfo
        Try
            Select Case GetMangleForBallanceInfo_
                Case GetMangleForBallanceInfo.MarkConnection
                    ' Marks new connections. For interface "ether2" the action value is
                    ' "=new-connection-mark=MikroBILL_LanBallance_CONNECTION_ether2", passthrough
                    ' is on, and the interface name is also passed as the twelfth argument.
                    Return New MangleInfo("prerouting", "", "", "", "", "", "mark-connection", "=new-connection-mark=MikroBILL_LanBallance_CONNECTION_" & InterfaceName, True, "MikroBILL_LanBallanceConnection_" & InterfaceName, "", InterfaceName, "")
                Case GetMangleForBallanceInfo.MarkPacket
                    ' Turning addresses into Int64 makes each range test below a pair of inclusive
                    ' numeric comparisons, with both bounds counted as inside the range.
                    Dim i64Adress As Int64 = ConvertIPtoINT2(MyParams.Server_IP)
                    ' True only when the server address lies in none of the listed ranges.
                    Dim ServerIPIsPublic As Boolean = Not ((ConvertIPtoINT2("10.0.0.0") <= i64Adress And i64Adress <= ConvertIPtoINT2("10.255.255.255")) Or (ConvertIPtoINT2("172.16.0.0") <= i64Adress And i64Adress <= ConvertIPtoINT2("172.31.255.255")) Or (ConvertIPtoINT2("192.168.0.0") <= i64Adress And i64Adress <= ConvertIPtoINT2("192.168.255.255")) Or (ConvertIPtoINT2("100.64.0.0") <= i64Adress And i64Adress <= ConvertIPtoINT2("100.127.255.255")))

                    Return New MangleInfo("prerouting", "", If(MyParams.Server_IP.Length > 6 And Not ServerIPIsPublic, "!" & MyParams.Server_IP, ""), "MikroBill_LanBallance_" & InterfaceName, "", "", "mark-routing", "=new-routing-mark=MikroBILL_LanBallance_MARK_" & InterfaceName, True, "MikroBILL_LanBallance_" & InterfaceName, "", "", "")

            End Select
        Catch ex As Exception
            ' Callers get Nothing after a logged exception, so they must check the result before
            ' handing it to CreateMangleRule.
            ErrorToLog(ex, "", True)
        End Try

        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the packet-marking rule for a whole group in the per-group download or upload chain.
    ''' Passthrough is True, so matching packets carry on to later rules in the same chain.
    ''' </summary>
    Public Function GetMangleForGroup(Group As Settings.GroupInfo, UpDown As TrafficDirection) As MangleInfo
        Try
            Dim GroupName = Group.Name
            ' An empty or missing group name becomes "NullGroup", so every built name still has a
            ' suffix, e.g. "MikroBILL_Download_NullGroup".
            If String.IsNullOrEmpty(GroupName) Then GroupName = "NullGroup"

            ' Download rules put the group's address list in the fifth argument and upload rules
            ' put it in the fourth, so the two directions match the same list from opposite sides.
            If UpDown = TrafficDirection.Down Then
                ' For group "Home" with GUID 42 this gives chain "MikroBILL_Download_Home", packet
                ' mark "MikroBILL_Group_DOWN_Home" and comment "MikroBILL_Group_DOWN_Home|42". The
                ' comment is the mark followed by "|" and the GUID.
                Return New MangleInfo("MikroBILL_Download_" & GroupName, "", "", "", "MikroBILL_Group_" & GroupName, "", "mark-packet", "=new-packet-mark=MikroBILL_Group_DOWN_" & GroupName, True, "MikroBILL_Group_DOWN_" & GroupName & "|" & Group.GUID, "", "", "")
            Else
                Return New MangleInfo("MikroBILL_Upload_" & GroupName, "", "", "MikroBILL_Group_" & GroupName, "", "", "mark-packet", "=new-packet-mark=MikroBILL_Group_UP_" & GroupName, True, "MikroBILL_Group_UP_" & GroupName & "|" & Group.GUID, "", "", "")
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the packet-marking rule for one tariff inside one group. Each rule sits in the
    ''' group's chain, and the address list and mark name depend on RuleType. Unlike group rules,
    ''' passthrough is False, so a match ends processing of that chain for the packet.
    ''' </summary>
    Friend Function GetMangleForTariff(Tariff As Settings.TarifInfo, Group As Settings.GroupInfo, UpDown As TrafficDirection, RuleType As RuleTypeInfo) As MangleInfo
        Try
            Dim GroupName = Group.Name
            If String.IsNullOrEmpty(GroupName) Then GroupName = "NullGroup"

            ' A direction and rule-type pair that no Case covers leaves both Selects without a
            ' return and ends at Return Nothing.
            If UpDown = TrafficDirection.Down Then
                Select Case RuleType
                    Case RuleTypeInfo.Main
                        ' Marks follow
                        ' "MikroBILL_Group_<group>_Tarif_[TURBO_|CREDIT_|BLOCKED_]DOWN_<NameToMangle>".
                        ' The comment repeats the mark and adds "|" and the tariff GUID.
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_DOWN_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_DOWN_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        Return New MangleInfo("MikroBILL_Download_" & GroupName, "", "", "", "MikroBILL_Tarif_" & Tariff.NameToMangle, "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")
                    Case RuleTypeInfo.Turbo
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_TURBO_DOWN_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_TURBO_DOWN_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        ' Each rule type matches its own address list. Main uses
                        ' "MikroBILL_Tarif_", Turbo "MikroBILL_Tarif_Turbo_", Credit
                        ' "MikroBILL_Tarif_Credit_" and Blocked "MikroBILL_Tarif_OFF_", each
                        ' followed by NameToMangle.
                        Dim DstList = "MikroBILL_Tarif_Turbo_" & Tariff.NameToMangle
                        Return New MangleInfo("MikroBILL_Download_" & GroupName, "", "", "", DstList, "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")

                    Case RuleTypeInfo.Credit
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_CREDIT_DOWN_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_CREDIT_DOWN_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        ' Worked case: group "Home", tariff NameToMangle "T10", Credit, Down gives
                        ' mark "MikroBILL_Group_Home_Tarif_CREDIT_DOWN_T10", matched against list
                        ' "MikroBILL_Tarif_Credit_T10" in chain "MikroBILL_Download_Home".
                        Dim DstList = "MikroBILL_Tarif_Credit_" & Tariff.NameToMangle
                        Return New MangleInfo("MikroBILL_Download_" & GroupName, "", "", "", DstList, "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")

                    Case RuleTypeInfo.Blocked
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_BLOCKED_DOWN_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_BLOCKED_DOWN_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        Dim DstList = "MikroBILL_Tarif_OFF_" & Tariff.NameToMangle
                        Return New MangleInfo("MikroBILL_Download_" & GroupName, "", "", "", DstList, "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")

                End Select

            Else
                Select Case RuleType
                    Case RuleTypeInfo.Main
                        ' Upload mirrors download, with the "_UP_" marks, the "MikroBILL_Upload_"
                        ' chain and the list moved to the fourth argument.
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_UP_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_UP_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        Return New MangleInfo("MikroBILL_Upload_" & GroupName, "", "", "MikroBILL_Tarif_" & Tariff.NameToMangle, "", "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")
                    Case RuleTypeInfo.Turbo
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_TURBO_UP_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_TURBO_UP_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        Dim SrcList = "MikroBILL_Tarif_Turbo_" & Tariff.NameToMangle
                        Return New MangleInfo("MikroBILL_Upload_" & GroupName, "", "", SrcList, "", "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")
                    Case RuleTypeInfo.Credit
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_CREDIT_UP_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_CREDIT_UP_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        Dim SrcList = "MikroBILL_Tarif_Credit_" & Tariff.NameToMangle
                        Return New MangleInfo("MikroBILL_Upload_" & GroupName, "", "", SrcList, "", "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")
                    Case RuleTypeInfo.Blocked
                        Dim PacketMark = "MikroBILL_Group_" & GroupName & "_Tarif_BLOCKED_UP_" & Tariff.NameToMangle
                        Dim CommentToMerge = ("MikroBILL_Group_" & GroupName & "_Tarif_BLOCKED_UP_" & Tariff.NameToMangle) & "|" & Tariff.GUID
                        Dim SrcList = "MikroBILL_Tarif_OFF_" & Tariff.NameToMangle
                        Return New MangleInfo("MikroBILL_Upload_" & GroupName, "", "", SrcList, "", "", "mark-packet", "=new-packet-mark=" & PacketMark, False, CommentToMerge, "", "", "")

                End Select
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Writes MangleObj to the router. If M carries an ID, the existing rule is updated with set;
    ''' otherwise a new rule is added. DstPos, when given, becomes place-before. The return value is
    ''' "" on every path, including after a lost connection.
    ''' </summary>
    Friend Function CreateMangleRule(MyTik As MikroTik, M As MTRI, MangleObj As MangleInfo, Optional DstPos As String = "") As String
        Try
            Dim sData As New List(Of String)
            Dim ID = ""
            ' When M is Nothing, ID stays empty, and every later ElseIf ID.Length > 0 is False.
            ' That guard is what keeps M's fields from being read when there is no existing rule.
            If Not IsNothing(M) Then ID = M.ID
            If ID.Length > 0 Then
                sData.Add("/ip/firewall/mangle/set")
                sData.Add("=numbers=" & ID)
            Else
                sData.Add("/ip/firewall/mangle/add")
            End If

            sData.Add("=chain=" & MangleObj.Chain)
            ' Each optional matcher follows the same pattern. A non-empty new value goes into the
            ' sentence. An empty one, on an update where the router's copy still holds a value,
            ' triggers a separate unset first, since set leaves unnamed properties as they were.
            If MangleObj.SrcAddress.Length > 0 Then
                sData.Add("=src-address=" & MangleObj.SrcAddress)
            ElseIf ID.Length > 0 Then
                If M.src_address.Length > 0 Then
                    Dim sData2 As New List(Of String)
                    sData2.Add("/ip/firewall/mangle/unset")
                    sData2.Add("=.id=" & M.ID)
                    sData2.Add("=value-name=src-address")
                    ' The unset is sent and its reply is drained before the main command is built
                    ' further, so the unset completes ahead of the set.
                    MyTik.Send3(sData2)
                    Dim oReply = MyTik.ReadToEnd()
                    ' A dropped connection aborts the whole update, so the main set is never sent
                    ' after a failed unset.
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                        Return ""
                    End If
                    sData2.Clear()
                    sData2 = Nothing
                End If
            End If
            If MangleObj.DstAddress.Length > 0 Then
                sData.Add("=dst-address=" & MangleObj.DstAddress)
            ElseIf ID.Length > 0 Then
                If M.dst_address.Length > 0 Then
                    Dim sData2 As New List(Of String)
                    sData2.Add("/ip/firewall/mangle/unset")
                    sData2.Add("=.id=" & M.ID)
                    sData2.Add("=value-name=dst-address")
                    MyTik.Send3(sData2)
                    Dim oReply = MyTik.ReadToEnd()
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                        Return ""
                    End If
                    sData2.Clear()
                    sData2 = Nothing
                End If
            End If
            If MangleObj.SrcAddressList.Length > 0 Then
                sData.Add("=src-address-list=" & MangleObj.SrcAddressList)
            ElseIf ID.Length > 0 Then
                If M.src_address_list.Length > 0 Then
                    Dim sData2 As New List(Of String)
                    sData2.Add("/ip/firewall/mangle/unset")
                    sData2.Add("=.id=" & M.ID)
                    sData2.Add("=value-name=src-address-list")
                    MyTik.Send3(sData2)
                    Dim oReply = MyTik.ReadToEnd()
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                        Return ""
                    End If
                    sData2.Clear()
                    sData2 = Nothing
                End If
            End If
            If MangleObj.DstAddressList.Length > 0 Then
                sData.Add("=dst-address-list=" & MangleObj.DstAddressList)
            ElseIf ID.Length > 0 Then
                If M.dst_address_list.Length > 0 Then
                    Dim sData2 As New List(Of String)
                    sData2.Add("/ip/firewall/mangle/unset")
                    sData2.Add("=.id=" & M.ID)
                    sData2.Add("=value-name=dst-address-list")
                    MyTik.Send3(sData2)
                    Dim oReply = MyTik.ReadToEnd()
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                        Return ""
                    End If
                    sData2.Clear()
                    sData2 = Nothing
                End If
            End If

            If MangleObj.PacketMark.Length > 0 Then
                sData.Add("=packet-mark=" & MangleObj.PacketMark)
            ElseIf ID.Length > 0 Then
                If M.PacketMark.Length > 0 Then
                    Dim sData2 As New List(Of String)
                    sData2.Add("/ip/firewall/mangle/unset")
                    sData2.Add("=.id=" & M.ID)
                    sData2.Add("=value-name=packet-mark")
                    MyTik.Send3(sData2)
                    Dim oReply = MyTik.ReadToEnd()
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                        Return ""
                    End If
                    sData2.Clear()
                    sData2 = Nothing
                End If
            End If
            ' in-interface has no unset branch, so on an update an existing in-interface value
            ' stays on the rule when MangleObj gives none.
            If MangleObj.InInterface.Length > 0 Then
                sData.Add("=in-interface=" & MangleObj.InInterface)
            End If
            If MangleObj.ConnectionMark.Length > 0 Then
                sData.Add("=connection-mark=" & MangleObj.ConnectionMark)
            ElseIf ID.Length > 0 Then
                If M.ConnectionMark.Length > 0 Then
                    Dim sData2 As New List(Of String)
                    sData2.Add("/ip/firewall/mangle/unset")
                    sData2.Add("=.id=" & M.ID)
                    sData2.Add("=value-name=connection-mark")
                    MyTik.Send3(sData2)
                    Dim oReply = MyTik.ReadToEnd()
                    If Not MyTik.Connected Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                        Return ""
                    End If
                    sData2.Clear()
                    sData2 = Nothing
                End If
            End If
            ' The action value is added word for word, so builders must supply the whole
            ' "=name=value" word themselves.
            sData.Add("=action=" & MangleObj.Action)
            If MangleObj.ActionValue.Length > 0 Then
                sData.Add(MangleObj.ActionValue)
            End If
            ' Passthrough is always written, as "yes" or "no", so an update replaces whatever the
            ' rule had before.
            sData.Add("=passthrough=" & If(MangleObj.Passthrough, "yes", "no"))
            If MangleObj.ConnectionState.Length > 0 Then
                sData.Add("=connection-state=" & MangleObj.ConnectionState)
            End If
            ' The comment is always sent, even when empty. The builders put the "name|GUID" text
            ' here.
            sData.Add("=comment=" & MangleObj.Comment)
            ' place-before applies only when a position is given; without one, add puts the rule
            ' wherever the router places new rules by default.
            If DstPos.Length > 0 Then
                sData.Add("=place-before=" & DstPos)
            End If
            ' The main add or set is sent last, after any unsets, and its reply is read to
            ' completion before the connection is checked.
            MyTik.Send3(sData)
            Dim oReply1 = MyTik.ReadToEnd()
            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                Return ""
            End If
            If oReply1.Count > 0 Then
                Dim M1 = MTstackF.FindParams_Ret(oReply1(0))
            End If
            sData.Clear()
            sData = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Moves rule ID in front of DstID. The comment below shows the same command in CLI form.
    ''' </summary>
    Public Sub MoveMangleRule(ID As String, DstID As String, MyTik As MikroTik)
        Try

            '/ip firewall mangle move numbers="" destination="*"

            Dim sData As New List(Of String)
            sData.Add("/ip/firewall/mangle/move")
            sData.Add("=numbers=" & ID)
            sData.Add("=destination=" & DstID)
            MyTik.Send3(sData)

            ' Waits for the router's reply before returning; a lost connection is only logged.
            MyTik.ReadToEnd(False)
            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace())
                Return
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is sent here. A raw remove sentence for rule ID is queued on Parent.DelayedActions
    ''' and goes out whenever that list is processed.
    ''' </summary>
    Public Sub RemoveMangleRule(ID As String, Parent As MikroTikObjects)
        Try


            Dim sData As New Text.StringBuilder
            sData.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
            ' The null character after the last word closes the sentence.
            sData.Append(ReturnWithLen("=numbers=" & ID) & vbNullChar)
            Parent.DelayedActions.Add(sData)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Finds queue types on the router whose names start with "MikroBILL_" and that no longer
    ''' belong to a known tariff or group, and queues their removal. It then hands the sorted
    ''' existing types to MakeQueueTypes. All of this runs only when queue trees or PCQ for simple
    ''' queues are enabled.
    ''' </summary>
    Public Sub ManageQueueTypes(Tarifs As List(Of Settings.TarifInfo), Groups As List(Of Settings.GroupInfo), MyConnection As Settings.Connection, MyTik As MikroTik)
        ' The removal list lives outside the Try, so ProcessDelayed still runs after an exception
        ' or when the feature flags are off. In that case the list may simply be empty.
        Dim DelayedStuff As New List(Of System.Text.StringBuilder)
        Try
            If MyConnection.UseQueueTree Or MyConnection.UsePCQforSimpleQueues Then
                Dim Tarifs_Up As New List(Of MTRI)
                Dim Tarifs_Down As New List(Of MTRI)
                Dim Tarifs_Up_Blocked As New List(Of MTRI)
                Dim Tarifs_Down_Blocked As New List(Of MTRI)
                Dim Tarif_Up_Credit As New List(Of MTRI)
                Dim Tarif_Down_Credit As New List(Of MTRI)
                Dim Tarif_Up_Turbo As New List(Of MTRI)
                Dim Tarif_Down_Turbo As New List(Of MTRI)
                Dim Tarif_Up_Group As New List(Of MTRI)
                Dim Tarif_Down_Group As New List(Of MTRI)
                Dim Tarif_Up_Group_Blocked As New List(Of MTRI)
                Dim Tarif_Down_Group_Blocked As New List(Of MTRI)

                Dim DeletableTypes As New List(Of MTRI)


                ' Queue types come from QueueRAW_Global. If it is Nothing, every list stays empty,
                ' and only the MakeQueueTypes call below still runs.
                If Not IsNothing(QueueRAW_Global) Then
                    For Each Cur In MTstackF.GetMTRI(QueueRAW_Global, Back_MT_Controller.Parent)
                        ' The prefixes are mutually distinct, e.g. "MikroBILL_Tarif_UP_" cannot
                        ' match a name starting "MikroBILL_Tarif_BLOCKED_UP_", so the order of
                        ' these tests does not change which list a type lands in.
                        If Cur.Name.StartsWith("MikroBILL_Tarif_UP_") Then
                            Tarifs_Up.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Tarif_DOWN_") Then
                            Tarifs_Down.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Tarif_BLOCKED_UP_") Then
                            Tarifs_Up_Blocked.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Tarif_BLOCKED_DOWN_") Then
                            Tarifs_Down_Blocked.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Group_UP_") Then
                            Tarif_Up_Group.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Group_DOWN_") Then
                            Tarif_Down_Group.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Group_BLOCKED_UP_") Then
                            Tarif_Up_Group_Blocked.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Group_BLOCKED_DOWN_") Then
                            Tarif_Down_Group_Blocked.Add(Cur)


                        ElseIf Cur.Name.StartsWith("MikroBILL_Tarif_CREDIT_UP_") Then
                            Tarif_Up_Credit.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Tarif_CREDIT_DOWN_") Then
                            Tarif_Down_Credit.Add(Cur)


                        ElseIf Cur.Name.StartsWith("MikroBILL_Tarif_TURBO_UP_") Then
                            Tarif_Up_Turbo.Add(Cur)
                        ElseIf Cur.Name.StartsWith("MikroBILL_Tarif_TURBO_DOWN_") Then
                            Tarif_Down_Turbo.Add(Cur)

                        End If

                        ' Every type read goes into DeletableTypes, whether or not a prefix
                        ' matched, so non-MikroBILL types reach the loop below and are filtered
                        ' there by name.
                        DeletableTypes.Add(Cur)
                    Next

                End If


                Dim FM As New List(Of MTRI)
                FM.AddRange(Tarifs_Up)
                FM.AddRange(Tarifs_Down)
                FM.AddRange(Tarifs_Up_Blocked)
                FM.AddRange(Tarifs_Down_Blocked)
                FM.AddRange(Tarif_Up_Group)
                FM.AddRange(Tarif_Down_Group)
                FM.AddRange(Tarif_Up_Group_Blocked)
                FM.AddRange(Tarif_Down_Group_Blocked)
                FM.AddRange(Tarif_Up_Credit)
                FM.AddRange(Tarif_Down_Credit)
                FM.AddRange(Tarif_Up_Turbo)
                FM.AddRange(Tarif_Down_Turbo)

                Dim DefaultTypes As New List(Of String)
                ' These nine shared type names are never removed, whatever their GUID lookup would
                ' give.
                DefaultTypes.AddRange({"MikroBILL_SFQ", "MikroBILL_PFIFO", "MikroBILL_PCQ_UP", "MikroBILL_PCQ_DOWN", "MikroBILL_PCQ", "MikroBILL_CAKE_UP", "MikroBILL_CAKE_DOWN", "MikroBILL_CAKE", "MikroBILL_CODEL"})
                For Each DT In DeletableTypes
                    If DT.Name.StartsWith("MikroBILL_") Then
                        If DefaultTypes.IndexOf(DT.Name) > -1 Then Continue For
                        Dim GUID As Long = -1
                        ' Only the first value returned by GetStartIndex is used as the GUID.
                        Dim MultyGUIDs = GetStartIndex(DT.Name)
                        GUID = MultyGUIDs(0)
                        Dim found_Tarif As Settings.TarifInfo = Nothing
                        Dim found_Group As Settings.GroupInfo = Nothing
                        ' A GUID of -1 skips both lookups. The group lookup runs only when no
                        ' tariff has that GUID.
                        If GUID > -1 Then
                            found_Tarif = FindIndexCore.FindTarifIndexFromGUID(GUID, Tarifs)
                            If IsNothing(found_Tarif) Then found_Group = FindIndexCore.FindGroupIndexFromGUID(GUID, Groups)
                        End If
                        ' A type is removed when neither a tariff nor a group owns its GUID,
                        ' including when the GUID was -1. A type whose GUID equals 7 and a tariff
                        ' in Tarifs with GUID 7 is kept.
                        If IsNothing(found_Tarif) And IsNothing(found_Group) Then

                            If DT.Name.StartsWith("MikroBILL_") Then
                                Dim sData As New Text.StringBuilder
                                sData.Append(ReturnWithLen("/queue/type/remove"))
                                sData.Append(ReturnWithLen("=numbers=" & DT.ID) & vbNullChar)
                                DelayedStuff.Add(sData)
                            End If

                        End If
                    End If
                Next


                ' The flag table has one row per tariff and eight columns, indices 0 to 7. With no
                ' tariffs the upper bound is -1, which gives an empty first dimension rather than
                ' an error.
                Dim qtypes(Tarifs.Count - 1, 7) As Boolean

                MakeQueueTypes(qtypes, Tarifs_Up, Tarifs_Down, Tarifs_Up_Blocked, Tarifs_Down_Blocked, Tarifs, "Tarif", Tarif_Up_Credit, Tarif_Down_Credit, Tarif_Up_Turbo, Tarif_Down_Turbo, MyConnection, MyTik)

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        ' All queued removals are sent here, after the scan and after MakeQueueTypes. Exceptions
        ' from this call are outside the Try and are not caught in this method.
        ProcessDelayed(DelayedStuff)

    End Sub
End Class
End Namespace
