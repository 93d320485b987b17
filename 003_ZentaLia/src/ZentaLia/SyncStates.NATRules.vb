' Makes the router's NAT table match a list of desired rules built from settings, then configures
' the web proxy and its capture-page access rule. ProcessNAT builds the desired list in order and
' reads the router's NAT table. ChekNATrules then removes duplicate and unknown "MIKROBILL" rules,
' adds missing rules, and moves misplaced ones. CheckSetNATrules and SetNATRule then correct field
' values on matched rules. Every step keeps the local NAT list and the Finded positions aligned
' with the router, so later steps index the right rule. CheckProxy collects its changes into a
' batch that ProcessDelayed sends at the end.
Imports System.Text
Namespace ZentaLia
Partial Class SyncStates

#Region "ProxyNAT"
    ''' <summary>
    ''' Sends a single move command for rule ID and adds a destination only when Dst is non-empty.
    ''' The reply is read to keep the connection in step, and a dropped connection is only logged.
    ''' </summary>
    Public Sub MoveNATrule(ID As String, Dst As String, MyTik As MikroTik)
        Try
            Dim Exec As New List(Of String)
            Exec.Add("/ip/firewall/nat/move")
            Exec.Add("=numbers=" & ID)
            If Dst.Length > 0 Then Exec.Add("=destination=" & Dst)
            MyTik.Send3(Exec)
            MyTik.ReadToEnd(False, 0L, False, False)
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reconciles the router rules in NAT against the desired rules in MyNAT, matching them by
    ''' exact comment. Finded holds one entry per desired rule: whether it was found, its current
    ''' index in NAT (Pos), and the index it should occupy (DstPos). NAT is edited in place so that
    ''' its indices keep mirroring the router after each remove, add and move.
    ''' </summary>
    Public Sub ChekNATrules(MyNAT As List(Of NAT_Rule_Info), NAT As List(Of MTRI), MyTik As MikroTik, Myconnection As Settings.Connection)
        Try
            Dim Finded(MyNAT.Count - 1) As FindedInfo
            Dim ExtraNATcount As Integer
            For i = 0 To Finded.Length - 1
                Finded(i) = New FindedInfo
            Next
' Restarts the scan after each removal. Once a list item is removed, the indices of both loops no
' longer point where they did.
Again:
            '-------------------Проверка что бы небыло дубликатов---------------
            For i = NAT.Count - 1 To 0 Step -1
                Dim tmp As MTRI = NAT(i)
                If tmp.Comment.ToUpper.StartsWith("MIKROBILL") Then
                    For n = NAT.Count - 1 To 0 Step -1
                        If i <> n Then
                            If NAT(i).Comment = NAT(n).Comment Then
                                RemoveNATrule(NAT(i).ID, MyTik)
                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                                NAT.RemoveAt(i)
                                GoTo Again
                            End If
                        End If
                    Next
                End If
            Next
            '-------------------Проверка что бы небыло дубликатов---------------
            ExtraNATcount = 0
            ' ExtraNATcount becomes the lowest index of any "MIKROBILL" rule, because the backward
            ' loop overwrites it on each hit. If rules 0 and 1 are foreign and rule 2 is managed,
            ' the offset is 2. It stays 0 when OtherNAT is off or when no managed rule exists.
            If Myconnection.OtherNAT Then
                For i As Integer = NAT.Count - 1 To 0 Step -1
                    If NAT(i).Comment.ToUpper.StartsWith("MIKROBILL") Then
                        ExtraNATcount = i
                    End If
                Next
            End If
            ' Walks router rules from the end so that RemoveAt(i) does not disturb indices not yet
            ' visited. Each rule is matched to the first desired rule with an equal comment.
            For i = NAT.Count - 1 To 0 Step -1
                Dim findedin As Integer = 0
                Do While NAT(i).Comment <> MyNAT(findedin).Comment
                    findedin += 1
                    If findedin > MyNAT.Count - 1 Then Exit Do
                Loop
                ' A findedin of MyNAT.Count means no match was found. Matched rules record where
                ' they sit and where they belong, which is their desired index shifted by
                ' ExtraNATcount.
                If findedin <= MyNAT.Count - 1 Then
                    Finded(findedin).Finded = True
                    Finded(findedin).Pos = i
                    Finded(findedin).DstPos = findedin + ExtraNATcount
                Else
                    ' Only unmatched rules with the managed prefix are deleted, so foreign rules
                    ' stay on the router.
                    If NAT(i).Comment.ToUpper.StartsWith("MIKROBILL") Then
                        RemoveNATrule(NAT(i).ID, MyTik)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        Else
                            NAT.RemoveAt(i)
                            ' Entries at or after the removed index slide down by one to keep Pos
                            ' pointing at the same rule.
                            For n = 0 To Finded.Length - 1
                                If Finded(n).Pos >= i Then
                                    Finded(n).Pos -= 1
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            '------------------------Добавление недостающего--------------------
            For i = 0 To Finded.Length - 1
                If Finded(i).Finded = False Then
                    ' If the target index i + ExtraNATcount exists, the new rule is placed before
                    ' that rule. Otherwise Dst is empty, CreateNATRule sends no placement, and the
                    ' local copy still goes in at index i. For example, with 3 rules, an offset of
                    ' 0 and rule 1 missing, the new rule is placed before NAT(1).
                    If NAT.Count > i Then
                        Dim Dst As String = "*0"
                        If NAT.Count > i + ExtraNATcount Then
                            Dst = NAT(i + ExtraNATcount).ID
                        Else
                            Dst = ""
                        End If
                        Dim Number As String = CreateNATRule(MyNAT(i), Dst, MyTik)
                        ' The placeholder carries only the returned ID. It keeps list positions
                        ' right, but it has no Finded entry and so gets no field update in
                        ' CheckSetNATrules.
                        Dim tmp As New MTRI
                        tmp.ID = Number
                        NAT.Insert(i, tmp)
                        ' Shifts the recorded positions of rules at or after the insert point,
                        ' because they each moved down one slot.
                        For n = 0 To Finded.Length - 1
                            If Finded(n).Pos >= i Then
                                Finded(n).Pos += 1
                            End If
                        Next
                    Else
                        Dim Number As String = CreateNATRule(MyNAT(i), "", MyTik)
                        Dim tmp As New MTRI
                        tmp.ID = Number
                        NAT.Add(tmp)
                    End If
                Else '---------------------------Перемещение если стоит не на своем меcте---------------------------
                    ' Moves happen only when OtherNAT is off, so ExtraNATcount is 0 here and
                    ' DstPos equals i. Under OtherNAT, matched rules are never reordered.
                    If Finded(i).Pos <> i + ExtraNATcount And Myconnection.OtherNAT = False Then
                        MoveNATrule(NAT(Finded(i).Pos).ID, NAT(Finded(i).DstPos).ID, MyTik)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        Else
                            ' Repeats the move in the local list, then shifts every recorded
                            ' position between the old and new index by one toward the gap. For
                            ' example, Pos 4 to DstPos 1 gives down=True, min 1 and max 4: entries
                            ' at 1 to 3 become 2 to 4, and the moved rule gets 1.
                            Dim tmp As MTRI = NAT(Finded(i).Pos)
                            NAT.Remove(tmp)
                            NAT.Insert(Finded(i).DstPos, tmp)
                            Dim min, max As Integer
                            Dim down As Boolean = False
                            If Finded(i).DstPos < Finded(i).Pos Then
                                down = True
                                min = Finded(i).DstPos
                                max = Finded(i).Pos
                            Else
                                min = Finded(i).Pos
                                max = Finded(i).DstPos
                            End If
                            For n = 0 To Finded.Length - 1
                                If Finded(n).Pos >= min And Finded(n).Pos <= max Then
                                    If n = i Then 'Изменяем перемещаемую
                                        Finded(i).Pos = i + ExtraNATcount
                                    Else
                                        If down Then
                                            Finded(n).Pos += 1
                                        Else
                                            Finded(n).Pos -= 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
NextCheck:
            ' Runs after all structural changes, so Finded(i).Pos indexes the final local list.
            CheckSetNATrules(MyNAT, NAT, Finded, MyTik, Myconnection)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends an add command with only the non-empty fields of MyNAT, plus place-before when DstID
    ''' is given. Nothing is sent if every field is empty.
    ''' </summary>
    Public Function CreateNATRule(MyNAT As NAT_Rule_Info, DstID As String, MyTik As MikroTik) As String
        Try
            Dim SendStatistick As Boolean = False
            Dim Exec As New List(Of String)
            Exec.Add("/ip/firewall/nat/add")
            If MyNAT.Action.Length > 0 Then
                Exec.Add("=action=" & MyNAT.Action)
                SendStatistick = True
            End If
            If MyNAT.Chain.Length > 0 Then
                Exec.Add("=chain=" & MyNAT.Chain)
                SendStatistick = True
            End If
            If MyNAT.Comment.Length > 0 Then
                Exec.Add("=comment=" & MyNAT.Comment)
                SendStatistick = True
            End If
            If MyNAT.Disabled.Length > 0 Then
                Exec.Add("=disabled=" & MyNAT.Disabled)
                SendStatistick = True
            End If
            If MyNAT.DstAddress.Length > 0 Then
                Exec.Add("=dst-address=" & MyNAT.DstAddress)
                SendStatistick = True
            End If
            If MyNAT.DstAddressList.Length > 0 Then
                Exec.Add("=dst-address-list=" & MyNAT.DstAddressList)
                SendStatistick = True
            End If
            If MyNAT.SrcAddress.Length > 0 Then
                Exec.Add("=src-address=" & MyNAT.SrcAddress)
                SendStatistick = True
            End If
            If MyNAT.SrcAddressList.Length > 0 Then
                Exec.Add("=src-address-list=" & MyNAT.SrcAddressList)
                SendStatistick = True
            End If
            If MyNAT.DstPort.Length > 0 Then
                Exec.Add("=dst-port=" & MyNAT.DstPort)
                SendStatistick = True
            End If
            If MyNAT.Protocol.Length > 0 Then
                Exec.Add("=protocol=" & MyNAT.Protocol)
                SendStatistick = True
            End If
            If MyNAT.ToAddresses.Length > 0 Then
                Exec.Add("=to-addresses=" & MyNAT.ToAddresses)
                SendStatistick = True
            End If
            If MyNAT.ToPorts.Length > 0 Then
                Exec.Add("=to-ports=" & MyNAT.ToPorts)
                SendStatistick = True
            End If
            ' SendStatistick is true once at least one field was added. Without it, the command
            ' would carry nothing but the path.
            If SendStatistick Then
                If DstID.Length > 0 Then Exec.Add("=place-before=" & DstID)
                MyTik.Send3(Exec)
                Dim Response As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Return ""
                Else
                    ' The ID of the created rule is read as Ret from the first reply line. If no
                    ' Ret comes back or nothing was sent, the function returns the DstID it was
                    ' given. It returns "" only when the connection is lost.
                    If Response.Count > 0 Then
                        Dim tmp As MTRI = MTstackF.FindParams(Response.Item(0), Nothing)
                        If tmp.Ret.Length > 0 Then
                            DstID = tmp.Ret
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return DstID
    End Function

    ''' <summary>
    ''' Updates an existing rule identified by DstID; an empty DstID does nothing. Fields that are
    ''' empty in MyNAT but set on the router are cleared with unset first, and then a single set
    ''' carries every non-empty field that differs.
    ''' </summary>
    Public Sub SetNATRule(MyNAT As NAT_Rule_Info, NAT As MTRI, DstID As String, MyTik As MikroTik)
        Try
            If DstID.Length > 0 Then
                Dim SendStatistick As Boolean = False
                Dim Exec As New List(Of String)
                Dim UnSet As New List(Of String)
                ' Only these seven fields are ever unset. Action, chain, comment, disabled and
                ' protocol are changed only when the desired value is non-empty.
                If MyNAT.DstAddress <> NAT.dst_address And MyNAT.DstAddress.Length = 0 Then UnSet.Add("dst-address")
                If MyNAT.DstAddressList <> NAT.dst_address_list And MyNAT.DstAddressList.Length = 0 Then UnSet.Add("dst-address-list")
                If MyNAT.SrcAddress <> NAT.src_address And MyNAT.SrcAddress.Length = 0 Then UnSet.Add("src-address")
                If MyNAT.SrcAddressList <> NAT.src_address_list And MyNAT.SrcAddressList.Length = 0 Then UnSet.Add("src-address-list")
                If MyNAT.DstPort <> NAT.dst_port And MyNAT.DstPort.Length = 0 Then UnSet.Add("dst-port")
                If MyNAT.ToAddresses <> NAT.to_addresses And MyNAT.ToAddresses.Length = 0 Then UnSet.Add("to-addresses")
                If MyNAT.ToPorts <> NAT.to_ports And MyNAT.ToPorts.Length = 0 Then UnSet.Add("to-ports")
                ' Each field needs its own unset command, and each reply is read before the next
                ' one is sent.
                For Each tmp In UnSet
                    Dim Exex As New List(Of String)
                    Exex.Add("/ip/firewall/nat/unset")
                    Exex.Add("=.id=" & DstID)
                    Exex.Add("=value-name=" & tmp)
                    MyTik.Send3(Exex)
                    Dim ExRes As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                Next
                Exec.Add("/ip/firewall/nat/set")
                Exec.Add("=numbers=" & DstID)
                If MyNAT.Action.Length > 0 And MyNAT.Action <> NAT.action Then
                    Exec.Add("=action=" & MyNAT.Action)
                    SendStatistick = True
                End If
                If MyNAT.Chain.Length > 0 And MyNAT.Chain <> NAT.Chain Then
                    Exec.Add("=chain=" & MyNAT.Chain)
                    SendStatistick = True
                End If
                If MyNAT.Comment.Length > 0 And MyNAT.Comment <> NAT.Comment Then
                    Exec.Add("=comment=" & MyNAT.Comment)
                    SendStatistick = True
                End If
                ' The router entry holds Disabled as a Boolean, so it is turned into "yes" or "no"
                ' to compare with the desired text. For example, desired "no" against a disabled
                ' rule gives "yes" ≠ "no", so disabled=no is sent.
                If MyNAT.Disabled.Length > 0 And MyNAT.Disabled <> If(NAT.Disabled, "yes", "no") Then
                    Exec.Add("=disabled=" & MyNAT.Disabled)
                    SendStatistick = True
                End If
                If MyNAT.DstAddress.Length > 0 And MyNAT.DstAddress <> NAT.dst_address Then
                    Exec.Add("=dst-address=" & MyNAT.DstAddress)
                    SendStatistick = True
                End If
                If MyNAT.DstAddressList.Length > 0 And MyNAT.DstAddressList <> NAT.dst_address_list Then
                    Exec.Add("=dst-address-list=" & MyNAT.DstAddressList)
                    SendStatistick = True
                End If
                If MyNAT.SrcAddress.Length > 0 And MyNAT.SrcAddress <> NAT.src_address Then
                    Exec.Add("=src-address=" & MyNAT.SrcAddress)
                    SendStatistick = True
                End If
                If MyNAT.SrcAddressList.Length > 0 And MyNAT.SrcAddressList <> NAT.src_address_list Then
                    Exec.Add("=src-address-list=" & MyNAT.SrcAddressList)
                    SendStatistick = True
                End If
                If MyNAT.DstPort.Length > 0 And MyNAT.DstPort <> NAT.dst_port Then
                    Exec.Add("=dst-port=" & MyNAT.DstPort)
                    SendStatistick = True
                End If
                If MyNAT.Protocol.Length > 0 And MyNAT.Protocol <> NAT.Protocol Then
                    Exec.Add("=protocol=" & MyNAT.Protocol)
                    SendStatistick = True
                End If
                If MyNAT.ToAddresses.Length > 0 And MyNAT.ToAddresses <> NAT.to_addresses Then
                    Exec.Add("=to-addresses=" & MyNAT.ToAddresses)
                    SendStatistick = True
                End If
                If MyNAT.ToPorts.Length > 0 And MyNAT.ToPorts <> NAT.to_ports Then
                    Exec.Add("=to-ports=" & MyNAT.ToPorts)
                    SendStatistick = True
                End If
                If SendStatistick Then
                    MyTik.Send3(Exec)
                    Dim Response As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies field updates to every desired rule that already existed on the router, using the
    ''' position ChekNATrules left in Finded. It stops at the first lost connection.
    ''' </summary>
    Public Sub CheckSetNATrules(MyNAT As List(Of NAT_Rule_Info), NAT As List(Of MTRI), Finded As FindedInfo(), MyTik As MikroTik, Myconnection As Settings.Connection)
        Try
            For i = 0 To Finded.Length - 1
                If Finded(i).Finded Then
                    Dim MyCreatedNAT As NAT_Rule_Info = MyNAT(i)
                    Dim MyCreatedNATid As MTRI = NAT(Finded(i).Pos)
                    SetNATRule(MyCreatedNAT, MyCreatedNATid, MyCreatedNATid.ID, MyTik)
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the desired rule list, whose order becomes the target order on the router: the
    ''' optional accident rule, then two ad rules per StopAds service, then the two web-capture
    ''' rules, the white-user accept rule and the masquerade rule. It reads the current NAT table
    ''' and hands both lists to ChekNATrules.
    ''' </summary>
    Sub ProcessNAT(MyTik As MikroTik, MyConnection As Settings.Connection)
        Try
            If NO_NAT Then Exit Sub
            ' This check reads CreateNATrules from Back_MT_Controller.Parent.MyConnection, not
            ' from the MyConnection argument.
            If Back_MT_Controller.Parent.MyConnection.CreateNATrules = False Then Exit Sub
            ' Only values 7 to 15 characters long are kept. Anything shorter or longer is replaced
            ' by GetMyFirstIP().
            If MyParams.WEB_CapIP.Length < 7 Or MyParams.WEB_CapIP.Length > 15 Then MyParams.WEB_CapIP = GetMyFirstIP()
            If MyParams.WEB_CapIP2.Length < 7 Or MyParams.WEB_CapIP2.Length > 15 Then MyParams.WEB_CapIP2 = GetMyFirstIP()
            Dim MyNAT As New List(Of NAT_Rule_Info)
            ' The accident rule is added only when accident mode, accident speed and the NoAccess
            ' type are all set, and this connection's GUID is in the linked list. When added, it
            ' comes first.
            If MyParams.UseAccidentMode And MyParams.UseAccidentSpeed And MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess Then
                If MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1 Then

                    Dim tmp As New NAT_Rule_Info("MikroBILL Accident", "netmap", "dstnat", 80, 80, "6", "", "", "no", "", "", MyParams.WEB_CapIP)
                    MyNAT.Add(tmp)
                End If
            End If

            ' Ad rules receive "no" only when both AdsToDNS and StopAds are on, and "yes"
            ' otherwise.
            Dim value As String = If(MyParams.AdsToDNS And MyParams.StopAds, "no", "yes")
            ' Services are walked from last to first, so their rule pairs appear in reverse of the
            ' ClientServices order. Each service gets a tcp rule and a udp rule for port 53.
            For i As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim ser As Settings.CustomServiceInfo = MyParams.ClientServices(i)
                If ser.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.StopAds Then
                    Dim tmp1 As New NAT_Rule_Info("MikroBILL_ADs_" & ser.Name & "1", "redirect", "dstnat", 53, 53, "tcp", "MikroBill_LinkedServices_" & ser.Name, "", value, "", "", "")
                    Dim tmp2 As New NAT_Rule_Info("MikroBILL_ADs_" & ser.Name & "2", "redirect", "dstnat", 53, 53, "udp", "MikroBill_LinkedServices_" & ser.Name, "", value, "", "", "")
                    MyNAT.AddRange({tmp1, tmp2})
                End If
            Next
            Dim DenyNAT As New NAT_Rule_Info("MikroBILL WEB-CAP2", "netmap", "dstnat", MyParams.WEB_CapPort2, 80, "tcp", "!MikroBill_All_Users", "!WhiteHosts", If(MyParams.NoMoneyToWEB2, "no", "yes"), "!" & MyParams.WEB_CapIP2, "", MyParams.WEB_CapIP2)

            ' The web-capture action follows WebCapNew: "redirect" when it is set, "netmap"
            ' otherwise.
            Dim DenyOffNAT As New NAT_Rule_Info("MikroBILL WEB-CAP", If(MyParams.WebCapNew, "redirect", "netmap"), "dstnat", MyParams.WEB_CapPort, 80, "tcp", "MikroBill_OFF_Users", "!WhiteHosts", If(MyParams.NoMoneyToWEB, "no", "yes"), "!" & MyParams.WEB_CapIP, "", MyParams.WEB_CapIP)
            Dim AcceptWhiteIPUsers As New NAT_Rule_Info("MikroBILL White Users", "accept", "srcnat", "", "", "", "MikroBILL_WhiteIP_Users", "", "no", "", "", "")
            Dim NATOn As New NAT_Rule_Info("MikroBILL Users NAT", "masquerade", "srcnat", "", "", "", "MikroBill_All_Drop", "", "no", "", "", "")
            MyNAT.AddRange({DenyNAT, DenyOffNAT, AcceptWhiteIPUsers, NATOn})
            ' API logging is suppressed only while the print command is sent and is restored
            ' before the reply is read.
            MyTik.TemporaryNoWriteAPIlogs = True
            MyTik.Send("/ip/firewall/nat/print", True)
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim Response As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            Dim MyNATrules As List(Of MTRI) = MTstackF.GetMTRI(Response, Nothing)
            ChekNATrules(MyNAT, MyNATrules, MyTik, MyConnection)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        ' Separate Try block, so the proxy check still runs when NAT processing throws.
        Try
            CheckProxy(MyTik, MyConnection)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the web proxy and the access rule commented "MikroBILL_WEB_CAP". Needed changes are
    ''' built as command words and collected in Setted, then all are handed to ProcessDelayed at the
    ''' end. ProcessDelayed also runs after an exception or Exit Try, but not after a lost
    ''' connection.
    ''' </summary>
    Public Sub CheckProxy(MyTik As MikroTik, MyConnection As Settings.Connection)
        Dim Setted As New List(Of StringBuilder)
        Try
            ' NeedToCleanWebProxy switches from enforcing the capture setup to turning it off. The
            ' flag is cleared once acted on.
            Dim NeedClean As Boolean = MyConnection.NeedToCleanWebProxy
            ' The proxy itself is read only when the new capture mode is on or a cleanup is
            ' pending.
            If MyParams.WebCapNew Or NeedClean Then
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/proxy/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                Dim Response As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
                Dim Param As MTRI = Nothing
                If Response.Count > 0 Then
                    Param = MTstackF.FindParams(Response.Item(0), Nothing)
                    If NeedClean = False Then
                        If Param.Disabled Or CInt(Param.Port) <> MyParams.WEB_CapPort Or Param.src_address <> "0.0.0.0" Or Param.Parent_proxy <> "0.0.0.0" Then
                            Dim cmd As New StringBuilder
                            ' Each word goes through ReturnWithLen, and the last word of a command
                            ' gets a trailing vbNullChar that closes it.
                            cmd.Append(ReturnWithLen("/ip/proxy/set"))
                            cmd.Append(ReturnWithLen("=enabled=yes"))
                            cmd.Append(ReturnWithLen("=parent-proxy=0.0.0.0"))
                            cmd.Append(ReturnWithLen("=src-address=0.0.0.0"))
                            cmd.Append(ReturnWithLen("=port=" & MyParams.WEB_CapPort) & vbNullChar)
                            Setted.Add(cmd)
                        End If
                    Else
                        MyConnection.NeedToCleanWebProxy = False
                        If IsNothing(Param) = False Then
                            If Param.Disabled = False Then
                                Dim cmd As New StringBuilder
                                cmd.Append(ReturnWithLen("/ip/proxy/set"))
                                cmd.Append(ReturnWithLen("=enabled=no") & vbNullChar)
                                Setted.Add(cmd)
                            End If
                        End If
                    End If
                End If
            End If
            MyTik.TemporaryNoWriteAPIlogs = True
            MyTik.Send("/ip/proxy/access/print", True)
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim Response2 As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            ' The access list is scanned for the first rule with the capture comment, and only
            ' that one is acted on.
            Dim MyNATrules As List(Of MTRI) = MTstackF.GetMTRI(Response2, Back_MT_Controller.Parent)
            For Each ProxyInc As MTRI In MyNATrules
                If ProxyInc.Comment = "MikroBILL_WEB_CAP" Then
                    ' During cleanup the rule is disabled if needed and the batch is sent at once.
                    ' Exiting here skips the add step below.
                    If NeedClean Then
                        MyConnection.NeedToCleanWebProxy = False
                        If ProxyInc.Disabled = False Then
                            Dim cmd As New StringBuilder
                            cmd.Append(ReturnWithLen("/ip/proxy/access/set"))
                            cmd.Append(ReturnWithLen("=.id=" & ProxyInc.ID))
                            cmd.Append(ReturnWithLen("=disabled=yes") & vbNullChar)
                            Setted.Add(cmd)
                        End If
                        ProcessDelayed(Setted)
                        Exit Sub
                    Else
                        If ProxyInc.Disabled Or
                            (ProxyInc.action <> "true" And ProxyInc.action <> "deny") Or
                            CInt(ProxyInc.dst_port) <> 80 Or
                            (ProxyInc.Redirect_to <> MyParams.WEB_CapIP & ":" & MyParams.WEB_CapPort & "/") Then
                            Dim cmd As New StringBuilder
                            cmd.Append(ReturnWithLen("/ip/proxy/access/set"))
                            cmd.Append(ReturnWithLen("=.id=" & ProxyInc.ID))
                            cmd.Append(ReturnWithLen("=disabled=no"))
                            cmd.Append(ReturnWithLen("=action=deny"))
                            cmd.Append(ReturnWithLen("=dst-port=80"))
                            cmd.Append(ReturnWithLen("=redirect-to=" & MyParams.WEB_CapIP & ":" & MyParams.WEB_CapPort & "/") & vbNullChar)
                            Setted.Add(cmd)
                        End If
                        ' Exit Try skips the add below, so an existing rule is never duplicated.
                        Exit Try
                    End If
                End If
            Next

            ' Reached only when no rule with the capture comment exists. A new one is added when
            ' both NoMoneyToWEB and WebCapNew are on.
            If MyParams.NoMoneyToWEB And MyParams.WebCapNew Then
                Dim cmd As New StringBuilder
                cmd.Append(ReturnWithLen("/ip/proxy/access/add"))
                cmd.Append(ReturnWithLen("=disabled=no"))
                cmd.Append(ReturnWithLen("=action=deny"))
                cmd.Append(ReturnWithLen("=dst-port=80"))
                cmd.Append(ReturnWithLen("=comment=MikroBILL_WEB_CAP"))
                cmd.Append(ReturnWithLen("=redirect-to=" & MyParams.WEB_CapIP & ":" & MyParams.WEB_CapPort & "/") & vbNullChar)
                Setted.Add(cmd)
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Sends everything collected in Setted, including after the Catch above.
        ProcessDelayed(Setted)
    End Sub

#End Region

End Class

End Namespace
