' Brings the NAT table of a MikroTik router in line with a list of desired rules built from
' settings, matching rules by their comment text. ProcessNAT builds the desired list and reads the
' router table, then hands both to ChekNATrules. That method deletes duplicate and unknown
' MIKROBILL-commented rules, creates missing ones and moves found ones into order, then
' CheckSetNATrules patches field differences through SetNATRule. A FindedInfo array, one entry per
' desired rule, records each rule's index in the local copy of the router table, and every
' removal, insert or move shifts those indices so they keep pointing at the same entries. After
' each router call the connection is checked, and a lost link logs and ends the pass.
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports System.Net.NetworkInformation

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Sends a move for rule ID; the reply is read only to drain it, and only the connection state
    ''' is acted on.
    ''' </summary>
    Public Sub MoveNATrule(ID As String, Dst As String, MyTik As MikroTik)
        Try
            Dim MyComd As New List(Of String)
            MyComd.Add("/ip/firewall/nat/move")
            MyComd.Add("=numbers=" & ID)
            ' An empty Dst sends the move without a destination.
            If Dst.Length <> 0 Then MyComd.Add("=destination=" & Dst)
            MyTik.Send3(MyComd)
            MyTik.ReadToEnd()
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                Exit Sub
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' MyNAT is the desired rules in target order; NAT is the router table in router order and is
    ''' edited in place so it keeps mirroring the router after each command.
    ''' </summary>
    Public Sub ChekNATrules(MyNAT As List(Of NAT_Rule_Info), NAT As List(Of MTRI), MyTik As MikroTik,
                                Myconnection As Settings.Connection)
        Try

            ' One tracking entry per desired rule, indexed the same as MyNAT; an empty MyNAT gives
            ' a zero-length array.
            Dim Finded(MyNAT.Count - 1) As FindedInfo
            For i = 0 To Finded.Length - 1
                Finded(i) = New FindedInfo
            Next

Search:
            ' Removes duplicate MIKROBILL rules. The outer scan runs from the end, so the first
            ' hit is the highest-index copy; it is deleted and the scan restarts because the
            ' indices have shifted. With equal comments at 2 and 5, index 5 is removed and index 2
            ' survives.
            For i = NAT.Count - 1 To 0 Step -1
                If NAT(i).Comment.ToUpper.StartsWith("MIKROBILL") Then
                    For i2 = NAT.Count - 1 To 0 Step -1
                        If (i <> i2) Then
                            If (NAT(i).Comment = NAT(i2).Comment) Then
                                RemoveNATrule(NAT(i).ID, MyTik)
                                If MyTik.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                    Exit Sub
                                End If
                                NAT.RemoveAt(i)
                                GoTo Search
                            End If
                        End If
                    Next
                End If
            Next

            ' When OtherNAT is set, this ends as the lowest index of any MIKROBILL rule, since the
            ' downward loop overwrites it each time. With such rules at 3 and 7 it ends at 3;
            ' otherwise it stays 0.
            Dim FirstChainPos As Integer = 0
            If Myconnection.OtherNAT Then
                For i = NAT.Count - 1 To 0 Step -1
                    If NAT(i).Comment.ToUpper.StartsWith("MIKROBILL") Then
                        FirstChainPos = i
                    End If
                Next
            End If

            ' Walks the router table from the end, pairing each rule with the first desired rule
            ' whose comment matches exactly (case-sensitive).
            For i = NAT.Count - 1 To 0 Step -1
                Dim i2 As Integer = 0
                Do Until NAT(i).Comment = MyNAT(i2).Comment
                    i2 += 1
                    ' Reaching MyNAT.Count means no desired rule carries this comment.
                    If i2 > MyNAT.Count - 1 Then
                        Exit Do
                    End If
                Loop

                If i2 <= MyNAT.Count - 1 Then
                    Finded(i2).Finded = True
                    Finded(i2).Pos = i
                    ' The target index is the desired position shifted past any foreign rules
                    ' ahead of the MIKROBILL block.
                    Finded(i2).DstPos = i2 + FirstChainPos
                Else
                    ' Unmatched rules not prefixed MIKROBILL (any case) are left alone on the
                    ' router.
                    If NAT(i).Comment.ToUpper.StartsWith("MIKROBILL") Then

                        RemoveNATrule(NAT(i).ID, MyTik)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                            Exit Sub
                        End If
                        NAT.RemoveAt(i)

                        ' After deleting index i, every recorded position at or above i drops by
                        ' one; since the scan runs downward, entries already matched sit above i.
                        For i3 = 0 To Finded.Length - 1
                            If Not Finded(i3).Pos < i Then
                                Finded(i3).Pos -= 1
                            End If
                        Next
                    End If
                End If
            Next

            ' Places rules in desired order, so positions 0 to i2-1 are settled before i2 is
            ' handled.
            For i2 = 0 To Finded.Length - 1
                If Not Finded(i2).Finded Then
                    ' If the table reaches index i2, the new rule is placed before the rule at i2
                    ' + FirstChainPos, or appended when that index is past the end.
                    If NAT.Count > i2 Then
                        Dim DstId As String = "*0"
                        If NAT.Count > i2 + FirstChainPos Then
                            DstId = NAT(i2 + FirstChainPos).ID
                        Else
                            DstId = ""
                        End If
                        ' Returns the ID from the router's reply, falling back to the place-before
                        ' ID.
                        Dim NewNAT As String = CreateNATRule(MyNAT(i2), DstId, MyTik)
                        Dim MyNAT2 As New MTRI With {.ID = NewNAT}
                        ' The local entry carries only the new ID, which is all later steps read
                        ' from it.
                        NAT.Insert(i2, MyNAT2)

                        For i3 = 0 To Finded.Length - 1
                            ' Entries at or after the insertion point move up one to follow the
                            ' shifted list.
                            If Not Finded(i3).Pos < i2 Then
                                Finded(i3).Pos += 1
                            End If
                        Next
                    Else
                        ' Table shorter than i2: the empty place-before makes the router add at
                        ' the end.
                        Dim NewNAT As String = CreateNATRule(MyNAT(i2), "", MyTik)
                        Dim MyNAT2 As New MTRI With {.ID = NewNAT}
                        NAT.Add(MyNAT2)
                    End If
                Else
                    ' Moves run only when OtherNAT is off, so FirstChainPos is 0 here and the
                    ' target equals i2.
                    If Finded(i2).Pos <> i2 + FirstChainPos And Not Myconnection.OtherNAT Then
                        MoveNATrule(NAT(Finded(i2).Pos).ID, NAT(Finded(i2).DstPos).ID, MyTik)
                        If MyTik.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                            Exit Sub
                        End If
                        ' Mirrors the router move in the local list so later indices still match.
                        Dim MNAT As MTRI = NAT(Finded(i2).Pos)
                        NAT.Remove(MNAT)
                        NAT.Insert(Finded(i2).DstPos, MNAT)

                        Dim i3 As Integer
                        Dim i4 As Integer

                        Dim UpFF As Boolean = False

                        ' Moving up (for example Pos 5 to DstPos 2) shifts entries at 2..4 to
                        ' 3..5; moving down shifts the entries between by -1. The moved entry
                        ' itself is set directly to its target.
                        If Finded(i2).DstPos < Finded(i2).Pos Then
                            UpFF = True
                            i3 = Finded(i2).DstPos
                            i4 = Finded(i2).Pos
                        Else
                            i3 = Finded(i2).Pos
                            i4 = Finded(i2).DstPos
                        End If
                        For i5 = 0 To Finded.Length - 1
                            If Finded(i5).Pos >= i3 And Finded(i5).Pos <= i4 Then
                                If i5 = i2 Then
                                    Finded(i2).Pos = i2 + FirstChainPos
                                    Continue For
                                Else
                                    If UpFF Then
                                        Finded(i5).Pos += 1
                                    Else
                                        Finded(i5).Pos -= 1
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Patching runs after all placement, and only for rules that already existed; newly
            ' added rules were created with their full settings.
            CheckSetNATrules(MyNAT, NAT, Finded, MyTik, Myconnection)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an add command from the non-empty fields only. If every field is empty nothing is
    ''' sent and DstID is returned unchanged; otherwise the result is the new rule's ID from the
    ''' reply, or DstID when none is parsed.
    ''' </summary>
    Public Function CreateNATRule(MyNAT As NAT_Rule_Info, DstID As String, MyTik As MikroTik) As String
        Try
            Dim RuleLy As Boolean = False
            Dim MyComd As New List(Of String)
            MyComd.Add("/ip/firewall/nat/add")

            If MyNAT.Action.Length > 0 Then
                MyComd.Add("=action=" & MyNAT.Action)
                RuleLy = True
            End If
            If MyNAT.Chain.Length > 0 Then
                MyComd.Add("=chain=" & MyNAT.Chain)
                RuleLy = True
            End If
            If MyNAT.Comment.Length > 0 Then
                MyComd.Add("=comment=" & MyNAT.Comment)
                RuleLy = True
            End If
            If MyNAT.Disabled.Length > 0 Then
                MyComd.Add("=disabled=" & MyNAT.Disabled)
                RuleLy = True
            End If

            If MyNAT.DstAddress.Length > 0 Then
                MyComd.Add("=dst-address=" & MyNAT.DstAddress)
                RuleLy = True
            End If
            If MyNAT.DstAddressList.Length > 0 Then
                MyComd.Add("=dst-address-list=" & MyNAT.DstAddressList)
                RuleLy = True
            End If

            If MyNAT.SrcAddress.Length > 0 Then
                MyComd.Add("=src-address=" & MyNAT.SrcAddress)
                RuleLy = True
            End If
            If MyNAT.SrcAddressList.Length > 0 Then
                MyComd.Add("=src-address-list=" & MyNAT.SrcAddressList)
                RuleLy = True
            End If

            If MyNAT.DstPort.Length > 0 Then
                MyComd.Add("=dst-port=" & MyNAT.DstPort)
                RuleLy = True
            End If
            If MyNAT.Protocol.Length > 0 Then
                MyComd.Add("=protocol=" & MyNAT.Protocol)
                RuleLy = True
            End If

            If MyNAT.ToAddresses.Length > 0 Then
                MyComd.Add("=to-addresses=" & MyNAT.ToAddresses)
                RuleLy = True
            End If
            If MyNAT.ToPorts.Length > 0 Then
                MyComd.Add("=to-ports=" & MyNAT.ToPorts)
                RuleLy = True
            End If

            If RuleLy Then
                ' place-before puts the new rule ahead of the rule with that ID; an empty DstID
                ' lets the router place it itself.
                If DstID.Length > 0 Then MyComd.Add("=place-before=" & DstID)
                MyTik.Send3(MyComd)
                Dim PL As List(Of String) = MyTik.ReadToEnd()
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                    Return ""
                End If
                If PL.Count > 0 Then
                    ' The first reply line is parsed, and its Ret field holds the ID of the
                    ' created rule.
                    Dim MyNewID As MTRI = MTstackF.FindParams(PL(0))
                    If MyNewID.Ret.Length > 0 Then
                        DstID = MyNewID.Ret
                    End If
                End If
            End If
        Catch ex As Exception
            ' On an exception the error is logged and the passed DstID is returned.
            ErrorToLog(ex, , True)
        End Try
        Return DstID
    End Function

    ''' <summary>
    ''' Updates rule DstID in two steps: first it unsets fields the desired rule leaves empty but
    ''' the router still holds, then it sends one set with only the fields that differ. An empty
    ''' DstID does nothing.
    ''' </summary>
    Public Sub SetNATRule(MyNAT As NAT_Rule_Info, NAT As MTRI, DstID As String, MyTik As MikroTik)
        Try
            Dim RuleLy As Boolean
            If DstID.Length > 0 Then
                RuleLy = False
                Dim MyComd As New List(Of String)
                Dim ForUnset As New List(Of String)

                ' Example: desired DstAddress is empty while the router holds a dst-address value,
                ' so that field is unset. Action, chain, comment, disabled and protocol are never
                ' unset.
                If (MyNAT.DstAddress <> NAT.dst_address And MyNAT.DstAddress.Length = 0) Then
                    ForUnset.Add("dst-address")
                End If
                If (MyNAT.DstAddressList <> NAT.dst_address_list And MyNAT.DstAddressList.Length = 0) Then
                    ForUnset.Add("dst-address-list")
                End If

                If (MyNAT.SrcAddress <> NAT.src_address And MyNAT.SrcAddress.Length = 0) Then
                    ForUnset.Add("src-address")
                End If
                If (MyNAT.SrcAddressList <> NAT.src_address_list And MyNAT.SrcAddressList.Length = 0) Then
                    ForUnset.Add("src-address-list")
                End If

                If (MyNAT.DstPort <> NAT.dst_port And MyNAT.DstPort.Length = 0) Then
                    ForUnset.Add("dst-port")
                End If

                If (MyNAT.ToAddresses <> NAT.to_addresses And MyNAT.ToAddresses.Length = 0) Then
                    ForUnset.Add("to-addresses")
                End If
                If (MyNAT.ToPorts <> NAT.to_ports And MyNAT.ToPorts.Length = 0) Then
                    ForUnset.Add("to-ports")
                End If


                ' Each field is cleared by its own unset command, and the loop stops early if the
                ' link drops.
                For Each S As String In ForUnset
                    Dim UnMyComd2 As New List(Of String)
                    UnMyComd2.Add("/ip/firewall/nat/unset")
                    UnMyComd2.Add("=.id=" & DstID)
                    UnMyComd2.Add("=value-name=" & S)
                    MyTik.Send3(UnMyComd2)
                    Dim P2 As List(Of String) = MyTik.ReadToEnd()
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                Next
                MyComd.Add("/ip/firewall/nat/set")
                MyComd.Add("=numbers=" & DstID)

                If MyNAT.Action.Length > 0 And MyNAT.Action <> NAT.action Then
                    MyComd.Add("=action=" & MyNAT.Action)
                    RuleLy = True
                End If

                If MyNAT.Chain.Length > 0 And MyNAT.Chain <> NAT.Chain Then
                    MyComd.Add("=chain=" & MyNAT.Chain)
                    RuleLy = True
                End If

                If MyNAT.Comment.Length > 0 And MyNAT.Comment <> NAT.Comment Then
                    MyComd.Add("=comment=" & MyNAT.Comment)
                    RuleLy = True
                End If
                ' The router record keeps Disabled as a Boolean, so it is turned into yes/no text
                ' to compare with the desired string.
                If MyNAT.Disabled.Length > 0 And MyNAT.Disabled <> If(NAT.Disabled, "yes", "no") Then
                    MyComd.Add("=disabled=" & MyNAT.Disabled)
                    RuleLy = True
                End If

                If MyNAT.DstAddress.Length > 0 And MyNAT.DstAddress <> NAT.dst_address Then
                    MyComd.Add("=dst-address=" & MyNAT.DstAddress)
                    RuleLy = True
                End If
                If MyNAT.DstAddressList.Length > 0 And MyNAT.DstAddressList <> NAT.dst_address_list Then
                    MyComd.Add("=dst-address-list=" & MyNAT.DstAddressList)
                    RuleLy = True
                End If

                If MyNAT.SrcAddress.Length > 0 And MyNAT.SrcAddress <> NAT.src_address Then
                    MyComd.Add("=src-address=" & MyNAT.SrcAddress)
                    RuleLy = True
                End If
                If MyNAT.SrcAddressList.Length > 0 And MyNAT.SrcAddressList <> NAT.src_address_list Then
                    MyComd.Add("=src-address-list=" & MyNAT.SrcAddressList)
                    RuleLy = True
                End If

                If MyNAT.DstPort.Length > 0 And MyNAT.DstPort <> NAT.dst_port Then
                    MyComd.Add("=dst-port=" & MyNAT.DstPort)
                    RuleLy = True
                End If

                If MyNAT.Protocol.Length > 0 And MyNAT.Protocol <> NAT.Protocol Then
                    MyComd.Add("=protocol=" & MyNAT.Protocol)
                    RuleLy = True
                End If

                If MyNAT.ToAddresses.Length > 0 And MyNAT.ToAddresses <> NAT.to_addresses Then
                    MyComd.Add("=to-addresses=" & MyNAT.ToAddresses)
                    RuleLy = True
                End If
                If MyNAT.ToPorts.Length > 0 And MyNAT.ToPorts <> NAT.to_ports Then
                    MyComd.Add("=to-ports=" & MyNAT.ToPorts)
                    RuleLy = True
                End If
                ' Nothing is sent when no field differs, so an already matching rule costs no set
                ' command.
                If RuleLy Then
                    MyTik.Send3(MyComd)
                    Dim PL As List(Of String) = MyTik.ReadToEnd()
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    Dim MyNewID As String = ""
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' For each rule matched on the router, passes the desired settings together with the router
    ''' record at its tracked position and that record's ID.
    ''' </summary>
    Public Sub CheckSetNATrules(MyNAT As List(Of NAT_Rule_Info), NAT As List(Of MTRI), Finded() As FindedInfo,
                                MyTik As MikroTik, Myconnection As Settings.Connection)
        Try
            For i = 0 To Finded.Length - 1
                If Finded(i).Finded Then
                    Dim M As NAT_Rule_Info = MyNAT(i)
                    Dim N As MTRI = NAT(Finded(i).Pos)
                    SetNATRule(M, N, N.ID, MyTik)
                    If MyTik.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                End If
            Next

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Sub ProcessNAT(MyTik As MikroTik, MyConnection As Settings.Connection)
        Try
            ' Either switch turns NAT handling off for this pass, and the proxy check after it is
            ' skipped too.
            If NO_NAT Then Exit Sub
            If Back_MT_Controller.Parent.MyConnection.CreateNATrules = False Then Exit Sub

            ' 7 to 15 characters is the length range of dotted IPv4 text; anything outside it is
            ' replaced with GetMyFirstIP.
            If MyParams.WEB_CapIP.Length < 7 Or MyParams.WEB_CapIP.Length > 15 Then
                MyParams.WEB_CapIP = GetMyFirstIP()
            End If

            If MyParams.WEB_CapIP2.Length < 7 Or MyParams.WEB_CapIP2.Length > 15 Then
                MyParams.WEB_CapIP2 = GetMyFirstIP()
            End If


            ' The order in which rules are added to this list is the order they are placed on the
            ' router.
            Dim MyNAT As New List(Of NAT_Rule_Info)

            ' The accident rule is added only when all three settings are active and this
            ' connection's GUID is listed.
            If MyParams.UseAccidentMode And MyParams.UseAccidentSpeed And MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess Then
                If MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1 Then
                    Dim NoMoneyNAT3 As New NAT_Rule_Info("MikroBILL Accident", "netmap", "dstnat", 80, 80,
                                                        6, "", "", "no", "", "", MyParams.WEB_CapIP)
                    MyNAT.Add(NoMoneyNAT3)
                End If
            End If

            ' ST is "no" only when both AdsToDNS and StopAds are set, and "yes" otherwise; every
            ' ad rule gets it.
            Dim ST As String = "yes"
            If MyParams.AdsToDNS And MyParams.StopAds Then ST = "no"

            ' Iterating from the end adds the ad rules in reverse order of ClientServices. Each
            ' StopAds service yields a tcp and a udp rule on port 53, suffixed 1 and 2 so their
            ' comments differ.
            For I = MyParams.ClientServices.Count - 1 To 0 Step -1

                Dim IB As Settings.CustomServiceInfo = MyParams.ClientServices(I)

                If IB.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.StopAds Then
                    Dim NoMoneyNAT1 As New NAT_Rule_Info("MikroBILL_ADs_" & IB.Name & "1", "redirect",
                                                         "dstnat", 53, 53, "tcp", "MikroBill_LinkedServices_" &
                                                         IB.Name, "", ST, "", "", "")
                    Dim NoMoneyNAT2 As New NAT_Rule_Info("MikroBILL_ADs_" & IB.Name & "2", "redirect",
                                                         "dstnat", 53, 53, "udp", "MikroBill_LinkedServices_" &
                                                         IB.Name, "", ST, "", "", "")
                    MyNAT.AddRange({NoMoneyNAT1, NoMoneyNAT2})
                End If
            Next


            Dim NoMoneyNAT As New NAT_Rule_Info("MikroBILL WEB-CAP2", "netmap", "dstnat", MyParams.WEB_CapPort2,
                                                80, "tcp", "!MikroBill_All_Users", "!WhiteHosts",
                                                If(MyParams.NoMoneyToWEB2, "no", "yes"), "!" &
                                                MyParams.WEB_CapIP2, "", MyParams.WEB_CapIP2)
            Dim WEBCAPNAT As New NAT_Rule_Info("MikroBILL WEB-CAP", If(MyParams.WebCapNew, "redirect", "netmap"),
                                               "dstnat", MyParams.WEB_CapPort, 80, "tcp", "MikroBill_OFF_Users",
                                               "!WhiteHosts", If(MyParams.NoMoneyToWEB, "no", "yes"), "!" &
                                               MyParams.WEB_CapIP, "", MyParams.WEB_CapIP)
            Dim WhiteNAT As New NAT_Rule_Info("MikroBILL White Users", "accept", "srcnat", "", "", "",
                                              "MikroBILL_WhiteIP_Users", "", "no", "", "", "")
            Dim UsersNAT As New NAT_Rule_Info("MikroBILL Users NAT", "masquerade", "srcnat", "", "", "",
                                              "MikroBill_All_Drop", "", "no", "", "", "")

            ' Final target order: accident rule if any, ad rules, WEB-CAP2, WEB-CAP, white users,
            ' then users NAT.
            MyNAT.AddRange({NoMoneyNAT, WEBCAPNAT, WhiteNAT, UsersNAT})

            'Смотрим есть ли у нас правило в MT и если нету добавляем его.
            MyTik.TemporaryNoWriteAPIlogs = True
            ' The print request is sent under the connection's NetworkLock with API logging
            ' suppressed.
            SyncLock MyTik.NetworkLock
                MyTik.Send("/ip/firewall/nat/print", True)
            End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False

            Dim P As List(Of String) = MyTik.ReadToEnd()
            If MyTik.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                Exit Sub
            End If

            ' Parses the reply into rule records in router order, which ChekNATrules treats as
            ' positions.
            Dim A As List(Of MTRI) = MTstackF.GetMTRI(P)

            ChekNATrules(MyNAT, A, MyTik, MyConnection)

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        ' The proxy check sits in its own Try, so it still runs when the NAT sync throws. The
        ' early Exit Sub returns above skip it.
        Try
            CheckProxy(MyTik, MyConnection)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

End Class
End Namespace
