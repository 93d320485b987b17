' Applies one remote edit to a single field of a stored group record and replies to the requesting
' terminal. The command array names the group by GUID, picks one of two field tables and a field
' code within it, and carries the new value as a string. The value is converted, checked against
' shared settings (scripts, telnet connections, DHCP pools, PPP profiles, interfaces, other
' groups) where the field refers to them, and written straight onto the shared group object. Each
' handled request ends in one WAITER or WAITER_BAD reply tagged with the request id, and the
' shared NeedToResend_Groups flag is raised once the group is found.
Namespace ZentaLia
    Partial Module ServiceBG_Core


#Region "Select_Group"
        ''' <summary>
        ''' MyCommand is read by position: index 1 is the request id echoed in every reply, 2 the
        ''' group GUID, 3 the table selector (0 or 1), 4 the field code within that table, and 5 the
        ''' new value as text. A success reply is WAITER with the id and True, or the new range GUID
        ''' for range adds. A failure reply is WAITER_BAD with the id and a message. Input that
        ''' fails to convert, or an array too short to hold index 5, throws and ends in the Catch
        ''' block.
        ''' </summary>
        Friend Sub Service_SET_GROUP_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
            Try
                ' Only API_Engine connections with more than one element are served. Any other
                ' request returns without sending anything, so the caller gets no reply at all.
                If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    ' A missing cashier record also returns silently. Only a present cashier
                    ' without the ProcessGroups permission gets a refusal reply, in the Else at
                    ' the bottom.
                    If Not IsNothing(CIND) Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then


                    ' The returned object is the stored group itself, not a copy made here, so
                    ' every assignment below changes the live settings directly.
                    Dim FindedGroupX As Settings.GroupInfo = FindGroupIndexFromGUID(MyCommand(2))

                    If Not IsNothing(FindedGroupX) Then

                        ' Int parses the numeric string and rounds down, so "0" selects the first
                        ' field table and "1" the second. Any other value falls to the outer Case
                        ' Else and gets "Unknown parameter!".
                        Select Case Int(MyCommand(3))

                            Case 0

                                Select Case Int(MyCommand(4))

                                    Case 0
                                        ' The raw string is assigned as-is, so its conversion
                                        ' depends on the property's declared type. A value that
                                        ' property cannot take throws and is reported through the
                                        ' Catch block.
                                        FindedGroupX.AddOnlyOnCreate = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)


                                    Case 1
                                        FindedGroupX.UseScript = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)


                                    Case 2
                                        ' A positive value is taken as a script GUID to look up.
                                        ' Zero or any negative number, for example "-5", unlinks
                                        ' the script by storing 0.
                                        If CLng(MyCommand(5)) > 0 Then

                                            Dim FindedScriptX As ScriptInfo = FindScriptFromGUID2(MyCommand(5))
                                            If Not IsNothing(FindedScriptX) Then
                                                ' The GUID is copied from the found script rather
                                                ' than from the command text. The field only ever
                                                ' holds 0 or a GUID that existed at the time of the
                                                ' lookup.
                                                FindedGroupX.LinkedOnScriptGUID = FindedScriptX.GUID
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"}, False)
                                            End If

                                        Else

                                            FindedGroupX.LinkedOnScriptGUID = 0
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                        End If


                                    Case 3
                                        ' This mirrors case 2 for the second script link: a
                                        ' positive value must match an existing script, while zero
                                        ' or negative clears the link.
                                        If CLng(MyCommand(5)) > 0 Then

                                            Dim FindedScriptX As ScriptInfo = FindScriptFromGUID2(MyCommand(5))
                                            If Not IsNothing(FindedScriptX) Then
                                                FindedGroupX.LinkedOffScriptGUID = FindedScriptX.GUID
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"}, False)
                                            End If

                                        Else

                                            FindedGroupX.LinkedOffScriptGUID = 0
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                        End If


                                    Case 4
                                        FindedGroupX.UseTelnet = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)


                                    Case 5
                                        If CLng(MyCommand(5)) > 0 Then

                                            ' This exact value is stored without any lookup, so it
                                            ' counts as valid even though no telnet connection
                                            ' carries it. Other positive values must match an
                                            ' existing telnet connection.
                                            If CLng(MyCommand(5)) = 77777777777 Then
                                                FindedGroupX.TelnetConnection = 77777777777
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                Dim FindedTelnetScriptX As Settings.TelnetConnectionInfo = FindTelnetIndexFromGUID2(MyCommand(5))
                                                If Not IsNothing(FindedTelnetScriptX) Then
                                                    FindedGroupX.TelnetConnection = FindedTelnetScriptX.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"}, False)
                                                End If
                                            End If

                                        Else

                                            ' Zero or a negative value clears the telnet link to
                                            ' 0, the same rule as the script links above.
                                            FindedGroupX.TelnetConnection = 0
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                        End If


                                    Case 6
                                        FindedGroupX.TelnetOnCommands = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)


                                    Case 7
                                        FindedGroupX.TelnetOffCommands = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 8
                                        FindedGroupX.AutoAdd = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 9
                                        ' The value must have the form "start||end". Without the
                                        ' "||" separator F has one element, F(1) throws, and the
                                        ' range is not added.
                                        Dim F() As String = Split(MyCommand(5), "||")
                                        Dim Rng As New IPRange(F(0), F(1), 0)
                                        FindedGroupX.AutoAddRanges.Add(Rng)
                                        ' The reply carries the new range's GUID instead of True.
                                        ' The client needs that GUID to remove this range later
                                        ' through case 10.
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), Rng.GUID}, False)

                                    Case 10
                                        ' The range is searched only inside this group's
                                        ' AutoAddRanges. A GUID that belongs to a range of another
                                        ' group is reported as not found.
                                        Dim FindedAutoAddRange As IPRange = FindIPRangeFromGUID(MyCommand(5), FindedGroupX)
                                        If Not IsNothing(FindedAutoAddRange) Then
                                            FindedGroupX.AutoAddRanges.Remove(FindedAutoAddRange)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"}, False)
                                        End If


                                    Case 11 ' name
                                        ' Names are compared in upper case against each other
                                        ' group's NameUP, so "Office" and "OFFICE" count as the
                                        ' same name.
                                        Dim NameUP As String = MyCommand(5).ToUpper
                                        For I As Integer = MyParams.Groups.Count - 1 To 0 Step -1

                                            ' The group being renamed is skipped. This lets it
                                            ' keep its own name or change only its letter case
                                            ' without hitting its own entry.
                                            If Not MyParams.Groups(I).GUID = FindedGroupX.GUID Then
                                                If MyParams.Groups(I).NameUP = NameUP Then
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Group with name {0} already exist!", MyCommand(5))}, False)
                                                    ' The jump skips both the rename and the success
                                                    ' reply. The name stays unchanged and the error
                                                    ' reply is the only one sent.
                                                    GoTo NameExistsCTRL
                                                End If
                                            End If

                                        Next

                                        ' An empty name is never written, but the success reply
                                        ' below is still sent. A client that sends "" sees success
                                        ' while the old name remains.
                                        If MyCommand(5).Length > 0 Then
                                            FindedGroupX.Name = MyCommand(5)
                                        End If

                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
NameExistsCTRL:

                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                End Select

                            ' The second table holds addressing, queue and speed settings. Its
                            ' codes restart at 0, so code 3 here and code 3 in the first table
                            ' touch different fields.
                            Case 1
                                Select Case Int(MyCommand(4))

                                    Case 0
                                        FindedGroupX.ContractPreffix = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 1
                                        ' Exactly zero clears the pool link. Any other number,
                                        ' negatives included, must match an existing DHCP pool,
                                        ' and the GUID is taken from the found pool.
                                        If CLng(MyCommand(5)) = 0 Then
                                            FindedGroupX.LinkedPoolGUID = 0
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Else
                                            Dim Fdp As DHCPpool = FindDHCPPoolIndexFromGUID2(MyCommand(5))
                                            If Not IsNothing(Fdp) Then
                                                FindedGroupX.LinkedPoolGUID = Fdp.GUID
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Pool not found!"}, False)
                                            End If
                                        End If

                                    Case 2
                                        ' Same rule as case 1 for the second pool link: zero
                                        ' clears it, and any other number must name an existing
                                        ' pool.
                                        If CLng(MyCommand(5)) = 0 Then
                                            FindedGroupX.LinkedPoolGUID2 = 0
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Else
                                            Dim Fdp As DHCPpool = FindDHCPPoolIndexFromGUID2(MyCommand(5))
                                            If Not IsNothing(Fdp) Then
                                                FindedGroupX.LinkedPoolGUID2 = Fdp.GUID
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Pool not found!"}, False)
                                            End If
                                        End If

                                    Case 3
                                        If MyCommand(5).Length > 0 Then
                                            ' The allowed profile names are collected from every
                                            ' ConnectParams entry. Empty names are skipped and
                                            ' each name is kept once, so lists {"a","b"} and
                                            ' {"b",""} give {"a","b"}.
                                            Dim AllProfiles As New List(Of String)
                                            For J As Integer = 0 To MyParams.ConnectParams.Count - 1
                                                For Each PRF As String In MyParams.ConnectParams(J).PPPprofiles.ToArray
                                                    If PRF.Length > 0 Then
                                                        If AllProfiles.IndexOf(PRF) < 0 Then
                                                            AllProfiles.Add(PRF)
                                                        End If
                                                    End If
                                                Next
                                            Next
                                            ' The match uses List.IndexOf with default string
                                            ' equality, so it is case-sensitive. "Default" does
                                            ' not match a stored "default".
                                            If AllProfiles.IndexOf(MyCommand(5)) > -1 Then
                                                FindedGroupX.PPPprofile = MyCommand(5)
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"}, False)
                                            End If
                                        Else
                                            ' An empty value is accepted without any lookup and
                                            ' clears the profile.
                                            FindedGroupX.PPPprofile = ""
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        End If


                                    Case 4
                                        If MyCommand(5).Length > 0 Then
                                            ' The same profile collection is rebuilt for the
                                            ' second profile field, so the rules from case 3 apply
                                            ' unchanged.
                                            Dim AllProfiles As New List(Of String)
                                            For J As Integer = 0 To MyParams.ConnectParams.Count - 1
                                                For Each PRF As String In MyParams.ConnectParams(J).PPPprofiles.ToArray
                                                    If PRF.Length > 0 Then
                                                        If AllProfiles.IndexOf(PRF) < 0 Then
                                                            AllProfiles.Add(PRF)
                                                        End If
                                                    End If
                                                Next
                                            Next
                                            If AllProfiles.IndexOf(MyCommand(5)) > -1 Then
                                                FindedGroupX.PPPprofile2 = MyCommand(5)
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"}, False)
                                            End If
                                        Else
                                            FindedGroupX.PPPprofile2 = ""
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        End If

                                    Case 5
                                        ' Zero clears the default interface. Any other value is
                                        ' taken as the GUID of an interface balance entry.
                                        If CLng(MyCommand(5)) = 0 Then
                                            FindedGroupX.DefInterface = ""
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Else
                                            ' Entries are scanned from the last ConnectParams to
                                            ' the first, and the first hit wins. If two entries
                                            ' share a GUID, the one in the later ConnectParams is
                                            ' used.
                                            For J As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                For Each IFB As InterfaceBallanceInfo In MyParams.ConnectParams(J).InterfaceBallance

                                                    If IFB.GUID = CLng(MyCommand(5)) Then
                                                        ' The interface name is stored, not its GUID.
                                                        ' Renaming the interface afterwards does not update
                                                        ' this group.
                                                        FindedGroupX.DefInterface = IFB.InterfaceName
                                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                        ' The jump skips the not-found reply below. Without
                                                        ' it a successful match would also send WAITER_BAD.
                                                        GoTo IdentifyCTRL
                                                    End If

                                                Next
                                            Next
                                            ' This is reached only when no entry in any
                                            ' ConnectParams has the requested GUID.
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"}, False)
IdentifyCTRL:
                                        End If

                                    Case 6
                                        ' This mirrors case 5 for the second outgoing interface.
                                        ' Zero clears it, and otherwise the first entry found by
                                        ' GUID supplies the stored name.
                                        If CLng(MyCommand(5)) = 0 Then
                                            FindedGroupX.OutInterface2 = ""
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Else
                                            For J As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                For Each IFB As InterfaceBallanceInfo In MyParams.ConnectParams(J).InterfaceBallance

                                                    If IFB.GUID = CLng(MyCommand(5)) Then
                                                        FindedGroupX.OutInterface2 = IFB.InterfaceName
                                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                        GoTo IdentifyCTRL21
                                                    End If

                                                Next
                                            Next
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"}, False)
IdentifyCTRL21:
                                        End If

                                    Case 7 'Information
                                        FindedGroupX.Information = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 8
                                        ' The stored value is the inverse of the sent one. "True"
                                        ' writes False and "False" writes True, so a client must
                                        ' send the opposite of the field's meaning.
                                        FindedGroupX.InfineteAdrList = Not CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 9
                                        ' BadDecimalSeparator is replaced with
                                        ' GoodDecimalSeparator before CSng parses with the current
                                        ' culture. This lets "12.5" and "12,5" give the same
                                        ' number.
                                        FindedGroupX.AbsoluteSpeedProz = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 10
                                        FindedGroupX.AbsoluteSpeed = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 11
                                        ' CInt rounds the value rather than truncating it, and no
                                        ' range check is made here. Any integer the conversion
                                        ' accepts is stored.
                                        FindedGroupX.AbsoluteSpeedType = CInt(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 12
                                        FindedGroupX.TotalSpeed = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 13
                                        ' This uses the same separator normalisation as case 9
                                        ' before parsing the percentage.
                                        FindedGroupX.TotalSpeedProz = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 14
                                        FindedGroupX.BlockWithoutAgent = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 15
                                        ' Like case 8, this stores the inverse of the sent
                                        ' boolean.
                                        FindedGroupX.NoWriteGetway = Not CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)


                                    Case 16
                                        FindedGroupX.UseInterfaceSpeedLimit = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 17
                                        FindedGroupX.InputTrafWithOutput = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 18
                                        FindedGroupX.ChangePortStatus = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 19
                                        FindedGroupX.PersonalWebAuth = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 20
                                        FindedGroupX.WriteToACL = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 21
                                        FindedGroupX.UseClientID = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 22
                                        FindedGroupX.GetUsersFirstMAC = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 23
                                        FindedGroupX.DHCP_Server = MyCommand(5)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 24
                                        ' A numeric code is mapped to a fixed queue kind name. For
                                        ' example "2" stores "pcq", and the client never sends the
                                        ' name itself.
                                        Select Case CInt(MyCommand(5))
                                            Case 0 'sfq
                                                FindedGroupX.SQkind = "sfq"
                                            Case 1 'pfifo
                                                FindedGroupX.SQkind = "pfifo"
                                            Case 2 'pcq
                                                FindedGroupX.SQkind = "pcq"
                                            Case 3 'cake
                                                FindedGroupX.SQkind = "cake"
                                            Case 4 'codel
                                                FindedGroupX.SQkind = "codel"
                                            Case Else
                                                ' An unknown code leaves SQkind unchanged. The jump
                                                ' skips the success reply so that only the error is
                                                ' sent.
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                                GoTo SQkindCTRL
                                        End Select

                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
SQkindCTRL:

                                    Case 25
                                        ' A numeric code is mapped to one of eight fixed queue
                                        ' type names, from 0 to 7. Codes outside that range leave
                                        ' TotalQueueType unchanged and send only the error reply.
                                        Select Case CInt(MyCommand(5))
                                            Case 0 'default 
                                                FindedGroupX.TotalQueueType = "default"
                                            Case 1 'default-small 
                                                FindedGroupX.TotalQueueType = "default-small"
                                            Case 2 'ethernet-default 
                                                FindedGroupX.TotalQueueType = "ethernet-default"
                                            Case 3 'hotspot-default
                                                FindedGroupX.TotalQueueType = "hotspot-default"
                                            Case 4 'MikroBILL_PFIFO
                                                FindedGroupX.TotalQueueType = "MikroBILL_PFIFO"
                                            Case 5 'MikroBILL_SFQ 
                                                FindedGroupX.TotalQueueType = "MikroBILL_SFQ"
                                            Case 6 'MikroBILL_CAKE
                                                FindedGroupX.TotalQueueType = "MikroBILL_CAKE"
                                            Case 7 'MikroBILL_CODEL
                                                FindedGroupX.TotalQueueType = "MikroBILL_CODEL"
                                            Case Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                                GoTo QueueTypeCTRL
                                        End Select

                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
QueueTypeCTRL:

                                    Case 26
                                        FindedGroupX.SyncToUserManager = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 27
                                        FindedGroupX.UserManagerCustomer = CStr(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 28
                                        FindedGroupX.NoDHCPandARPForPPP = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 29
                                        FindedGroupX.UserManagerProfile = CStr(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    Case 30
                                        FindedGroupX.UserManagerChangeUserState = CBool(MyCommand(5))
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                    ' An unknown code in the second table changes nothing, but
                                    ' control still reaches the resend flag below.
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)

                                End Select

                            ' Only selectors 0 and 1 are handled. Other values reply with an error
                            ' and change nothing.
                            Case Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)

                        End Select

                        ' This is set whenever the group was found, even after an error reply in
                        ' which nothing changed. It is skipped only when an exception leaves the
                        ' method first.
                        NeedToResend_Groups = True

                    Else
                        ' The group GUID did not match any stored group, so nothing is changed and
                        ' the resend flag stays unset.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"}, False)
                    End If

                        Else
                            ' The refusal text comes from the shared Strings table, formatted with
                            ' the cashier's login.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Each exception is logged first. Any field already assigned before the failure
                ' keeps its new value.
                ErrorToLog(ex, "", False, False, False)
                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    ' Only API_Engine terminals get the error reply. It carries the exception
                    ' message and stack trace, joined by NewLineConst.
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
                End If
            End Try
        End Sub
#End Region


    End Module
End Namespace
