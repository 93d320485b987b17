' Applies one remote edit to a single group's settings and answers the API terminal that asked for
' it. Service_SET_GROUP_DATA checks the connection type, the cashier and its ProcessGroups
' permission, then finds the group by the GUID in MyCommand(2). It dispatches on MyCommand(3) as a
' section (0 or 1) and MyCommand(4) as a parameter index, and takes the new value from
' MyCommand(5). Every reply goes through SBG.Send carrying MyCommand(1) as its first item:
' "WAITER" on success and "WAITER_BAD" with a message on rejection. Linked scripts, telnet
' connections, DHCP pools, PPP profiles and interfaces are checked against lookup helpers or the
' shared Core_Base.MyParams data before they are stored.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Indices 1 through 5 of MyCommand are read on the handled paths. A shorter array, or text
    ''' that the CLng, CBool, CSng or Int conversions reject, raises an exception that the Catch
    ''' block turns into a "WAITER_BAD" reply.
    ''' </summary>
    Friend Sub Service_SET_GROUP_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            ' Requests from other connection types, or with one entry or fewer, fall through
            ' silently and get no reply at all. And is not short-circuiting, so both conditions
            ' are evaluated.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then

                ' When there is no cashier, no reply is sent either; only the permission failure
                ' further down produces an error message.
                If IsNothing(CIND) = False Then

                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then

                        ' The result is used as the group object itself and checked for Nothing.
                        ' All later assignments go to mItem, and this method never calls a save;
                        ' the flag at the end is the only follow-up it raises.
                        Dim mItem As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(MyCommand(2)))

                        If IsNothing(mItem) = False Then

                            ' Int converts the text to a number and rounds it down. Section 0
                            ' covers script, telnet, auto-add, IP range and name settings; section
                            ' 1 covers pools, PPP profiles, interfaces, speed and queue settings.
                            ' Any other section is rejected below.
                            Select Case Int(MyCommand(3))

                                Case 0

                                    ' Every case replies exactly once: "WAITER" with True, or with
                                    ' the new range GUID for case 9, or "WAITER_BAD" with a
                                    ' reason.
                                    Select Case Int(MyCommand(4))

                                        Case 0
                                            ' CBool accepts "True"/"False" or numeric text, where
                                            ' nonzero means True.
                                            mItem.AddOnlyOnCreate = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                        Case 1
                                            mItem.UseScript = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                        Case 2
                                            ' A value of 0 or below unlinks the script. A positive
                                            ' value must resolve through FindScriptFromGUID2, and
                                            ' the GUID stored is the one taken from the found
                                            ' script.
                                            If CLng(MyCommand(5)) > 0 Then
                                                Dim myscript As ScriptInfo = FindScriptFromGUID2(CLng(MyCommand(5)))
                                                If IsNothing(myscript) = False Then
                                                    mItem.LinkedOnScriptGUID = myscript.GUID

                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"})
                                                End If
                                            Else
                                                mItem.LinkedOnScriptGUID = 0

                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If

                                        Case 3
                                            ' This case follows the same rules as case 2, but it
                                            ' sets the "off" script link instead of the "on" one.
                                            If CLng(MyCommand(5)) > 0 Then
                                                Dim myscript As ScriptInfo = FindScriptFromGUID2(CLng(MyCommand(5)))
                                                If IsNothing(myscript) = False Then
                                                    mItem.LinkedOffScriptGUID = myscript.GUID

                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"})
                                                End If
                                            Else
                                                mItem.LinkedOffScriptGUID = 0

                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If


                                        Case 4
                                            mItem.UseTelnet = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})


                                        Case 5
                                            ' A value of 0 or below clears the telnet link. A
                                            ' positive value is either the single literal checked
                                            ' next or a GUID that must resolve to a telnet
                                            ' connection.
                                            If CLng(MyCommand(5)) > 0 Then
                                                ' This one literal is stored as given without any
                                                ' lookup, unlike every other positive value.
                                                If CLng(MyCommand(5)) = 77777777777 Then
                                                    mItem.TelnetConnection = 77777777777

                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    ' Only an existing connection's GUID is stored; if
                                                    ' the lookup returns Nothing, the group keeps its
                                                    ' previous TelnetConnection.
                                                    Dim TCI As Settings.TelnetConnectionInfo = FindTelnetIndexFromGUID2(CLng(MyCommand(5)))
                                                    If IsNothing(TCI) = False Then
                                                        mItem.TelnetConnection = TCI.GUID

                                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                    Else
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"})
                                                    End If
                                                End If

                                            Else
                                                mItem.TelnetConnection = 0

                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If


                                        Case 6
                                            ' The command text is stored verbatim, so an empty
                                            ' value clears it.
                                            mItem.TelnetOnCommands = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})


                                        Case 7
                                            mItem.TelnetOffCommands = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})


                                        Case 8
                                            mItem.AutoAdd = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})


                                        Case 9


                                            ' The value is expected as two pieces joined by "||";
                                            ' for example "a||b" gives content(0)="a" and
                                            ' content(1)="b". Pieces after the second are ignored.
                                            ' With no separator, content(1) throws, and the Catch
                                            ' block sends the error reply.
                                            Dim content() As String = Split(MyCommand(5), "||")

                                            ' The two pieces go in as the first two constructor
                                            ' arguments, with 0 as the third. The reply returns
                                            ' mItem2.GUID so the client can refer to the new range
                                            ' later, for example when removing it with case 10.
                                            Dim mItem2 As New IPRange(content(0), content(1), 0)

                                            mItem.AutoAddRanges.Add(mItem2)

                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), mItem2.GUID})

                                        Case 10
                                            ' The lookup is limited to ranges of this group, so a
                                            ' GUID belonging to another group's range is reported
                                            ' as not found.
                                            Dim mItem2 As IPRange = FindIPRangeFromGUID(CLng(MyCommand(5)), mItem)
                                            If IsNothing(mItem2) = False Then
                                                mItem.AutoAddRanges.Remove(mItem2)
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"})
                                            End If

                                        Case 11
                                            ' Names are compared in upper case against each
                                            ' group's NameUP, so "Office" and "OFFICE" count as
                                            ' the same name.
                                            Dim upName As String = MyCommand(5).ToUpper

                                            ' The loop scans every group, skipping only the one
                                            ' being renamed. Renaming a group to a different
                                            ' casing of its own name is therefore allowed.
                                            For i = Core_Base.MyParams.Groups.Count - 1 To 0 Step -1

                                                If Core_Base.MyParams.Groups(i).GUID <> mItem.GUID Then

                                                    If Core_Base.MyParams.Groups(i).NameUP = upName Then

                                                        ' Exit Select leaves the parameter Select here, so
                                                        ' the rename and the success reply below are both
                                                        ' skipped. The "{0}" in the message is sent as
                                                        ' written.
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group with name {0} already exist!"})
                                                        Exit Select

                                                    End If

                                                End If

                                            Next


                                            ' An empty value leaves the name unchanged but still
                                            ' gets a success reply, unless another group's NameUP
                                            ' is also empty, in which case the duplicate check
                                            ' above rejects it first.
                                            If MyCommand(5).Length > 0 Then
                                                mItem.Name = MyCommand(5)
                                            End If

                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                        Case Else
                                            ' This covers parameter indices outside 0 to 11 for
                                            ' section 0.
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})

                                    End Select

                                Case 1

                                    ' Parameters 0 to 30 are handled in this section. Several of
                                    ' them store a value derived from the input rather than the
                                    ' raw text: inverted booleans, resolved interface names and
                                    ' mapped queue names.
                                    Select Case Int(MyCommand(4))

                                        Case 0
                                            ' This value is stored verbatim with no validation.
                                            mItem.ContractPreffix = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 1
                                            ' Pool links use 0 to unlink; any other number must
                                            ' match an existing DHCP pool, and the pool's own GUID
                                            ' is what gets stored.
                                            Select Case CLng(MyCommand(5))

                                                Case 0
                                                    mItem.LinkedPoolGUID = 0
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                                Case Else
                                                    Dim pool As DHCPpool = FindDHCPPoolIndexFromGUID2(CLng(MyCommand(5)))
                                                    If IsNothing(pool) = False Then
                                                        mItem.LinkedPoolGUID = pool.GUID
                                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                    Else
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Pool not found!"})
                                                    End If

                                            End Select

                                        Case 2
                                            ' This case follows the same rules as case 1, but it
                                            ' fills the second pool link.
                                            Select Case CLng(MyCommand(5))

                                                Case 0
                                                    mItem.LinkedPoolGUID2 = 0
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                                Case Else
                                                    Dim pool As DHCPpool = FindDHCPPoolIndexFromGUID2(CLng(MyCommand(5)))
                                                    If IsNothing(pool) = False Then
                                                        mItem.LinkedPoolGUID2 = pool.GUID
                                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                    Else
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Pool not found!"})
                                                    End If

                                            End Select

                                        Case 3
                                            ' An empty value clears the profile. Otherwise the
                                            ' value must match a profile name collected from the
                                            ' connection parameters.
                                            If MyCommand(5).Length > 0 Then
                                                Dim foundedprofiles As New List(Of String)

                                                ' This builds a distinct list of non-empty PPP
                                                ' profile names across every ConnectParams entry.
                                                ' Duplicates from several entries are kept only
                                                ' once.
                                                For i = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each profile In Core_Base.MyParams.ConnectParams(i).PPPprofiles.ToArray
                                                        If profile.Length > 0 Then
                                                            If foundedprofiles.IndexOf(profile) < 0 Then foundedprofiles.Add(profile)
                                                        End If
                                                    Next
                                                Next


                                                ' List.IndexOf uses ordinal string equality, so the
                                                ' match is case-sensitive: "Default" does not match
                                                ' "default".
                                                If foundedprofiles.IndexOf(MyCommand(5)) > -1 Then

                                                    mItem.PPPprofile = MyCommand(5)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"})
                                                End If

                                            Else
                                                mItem.PPPprofile = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If

                                        Case 4 'pppprofile 2

                                            ' This case uses the same profile check as case 3, but
                                            ' writes PPPprofile2.
                                            If MyCommand(5).Length > 0 Then
                                                Dim foundedprofiles As New List(Of String)

                                                For i = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each profile In Core_Base.MyParams.ConnectParams(i).PPPprofiles.ToArray
                                                        If profile.Length > 0 Then
                                                            If foundedprofiles.IndexOf(profile) < 0 Then foundedprofiles.Add(profile)
                                                        End If
                                                    Next
                                                Next


                                                If foundedprofiles.IndexOf(MyCommand(5)) > -1 Then

                                                    mItem.PPPprofile2 = MyCommand(5)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"})
                                                End If

                                            Else
                                                mItem.PPPprofile2 = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If

                                        Case 5 'DefInterface

                                            ' Interfaces are chosen by the GUID of an
                                            ' InterfaceBallance entry, but the group stores that
                                            ' entry's InterfaceName, not the GUID. The value 0
                                            ' clears the field.
                                            Select Case CLng(MyCommand(5))
                                                Case 0
                                                    mItem.DefInterface = ""

                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                                Case Else
                                                    ' Connection parameters are walked from last to
                                                    ' first, so if two entries share a GUID, the one in
                                                    ' the later ConnectParams wins.
                                                    For i = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                        For Each ib As InterfaceBallanceInfo In Core_Base.MyParams.ConnectParams(i).InterfaceBallance
                                                            If ib.GUID = CLng(MyCommand(5)) Then
                                                                mItem.DefInterface = ib.InterfaceName
                                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                                ' This jump skips the "Interface not found!" reply
                                                                ' after a match; it lands on nx at the end of this
                                                                ' case.
                                                                GoTo nx
                                                            End If
                                                        Next
                                                    Next

                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"})
                                            End Select
' This label ends case 5. Both the match path and the normal fall-through arrive here and leave
' the parameter Select.
nx:
                                        Case 6 'OutInterface2
                                            ' This case resolves OutInterface2 the same way case 5
                                            ' resolves DefInterface; the jump to nx2 likewise
                                            ' skips the not-found reply.
                                            Select Case CLng(MyCommand(5))

                                                Case 0
                                                    mItem.OutInterface2 = ""
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                                Case Else
                                                    For i = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                        For Each ib As InterfaceBallanceInfo In Core_Base.MyParams.ConnectParams(i).InterfaceBallance
                                                            If ib.GUID = CLng(MyCommand(5)) Then
                                                                mItem.OutInterface2 = ib.InterfaceName
                                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                                GoTo nx2
                                                            End If
                                                        Next
                                                    Next

                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"})
                                            End Select
nx2:
                                        Case 7
                                            mItem.Information = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 8
                                            ' The stored flag is the inverse of the sent value:
                                            ' sending "True" stores False.
                                            mItem.InfineteAdrList = Not CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 9
                                            ' The separator is swapped before conversion because
                                            ' CSng parses using the current culture's decimal
                                            ' separator.
                                            Dim x As String = MyCommand(5).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)
                                            mItem.AbsoluteSpeedProz = CSng(x)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 10
                                            mItem.AbsoluteSpeed = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 11
                                            ' The number is stored as given, with no range check.
                                            mItem.AbsoluteSpeedType = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 12
                                            mItem.TotalSpeed = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 13
                                            Dim x As String = MyCommand(5).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator)
                                            mItem.TotalSpeedProz = CSng(x)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 14
                                            mItem.BlockWithoutAgent = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 15
                                            ' This is also inverted: sending "True" stores False
                                            ' in NoWriteGetway.
                                            mItem.NoWriteGetway = Not CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 16
                                            mItem.UseInterfaceSpeedLimit = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 17
                                            mItem.InputTrafWithOutput = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 18
                                            mItem.ChangePortStatus = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 19
                                            mItem.PersonalWebAuth = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 20
                                            mItem.WriteToACL = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 21
                                            mItem.UseClientID = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 22
                                            mItem.GetUsersFirstMAC = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 23
                                            ' This text is stored verbatim; an empty string is
                                            ' accepted.
                                            mItem.DHCP_Server = CStr(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 24
                                            ' The numeric choices 0 to 4 map to fixed queue kind
                                            ' names; the group stores the name, not the number.
                                            Select Case CInt(MyCommand(5))
                                                Case 0
                                                    mItem.SQkind = "sfq"
                                                Case 1
                                                    mItem.SQkind = "pfifo"
                                                Case 2
                                                    mItem.SQkind = "pcq"
                                                Case 3
                                                    mItem.SQkind = "cake"
                                                Case 4
                                                    mItem.SQkind = "codel"
                                                Case Else
                                                    ' An out-of-range choice leaves SQkind unchanged.
                                                    ' The jump to nx3 skips the success reply so only
                                                    ' this error goes out.
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                                    GoTo nx3
                                            End Select
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                        Case 25

                                            ' The choices 0 to 7 map to fixed total queue type
                                            ' names. As in case 24, anything else is rejected and
                                            ' SQkind's sibling field is left as it was.
                                            Select Case CInt(MyCommand(5))
                                                Case 0
                                                    mItem.TotalQueueType = "default"
                                                Case 1
                                                    mItem.TotalQueueType = "default-small"
                                                Case 2
                                                    mItem.TotalQueueType = "ethernet-default"
                                                Case 3
                                                    mItem.TotalQueueType = "hotspot-default"
                                                Case 4
                                                    mItem.TotalQueueType = "MikroBILL_PFIFO"
                                                Case 5
                                                    mItem.TotalQueueType = "MikroBILL_SFQ"
                                                Case 6
                                                    mItem.TotalQueueType = "MikroBILL_CAKE"
                                                Case 7
                                                    mItem.TotalQueueType = "MikroBILL_CODEL"
                                                Case Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                                    GoTo nx3
                                            End Select

                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                        Case 26
                                            ' The UserManager fields from here to case 30 are
                                            ' stored directly from the value, with no lookup
                                            ' against existing customers or profiles.
                                            mItem.SyncToUserManager = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 27
                                            mItem.UserManagerCustomer = CStr(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 28
                                            mItem.NoDHCPandARPForPPP = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 29
                                            mItem.UserManagerProfile = CStr(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 30
                                            mItem.UserManagerChangeUserState = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        ' This covers parameter indices outside 0 to 30 for
                                        ' section 1.
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})

                                    End Select
' nx3 marks the end of section 1's handling; queue-type rejections jump here so they do not also
' send "WAITER".
nx3:
                                ' A section other than 0 or 1 is rejected without touching the
                                ' group.
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})

                            End Select


                            ' This flag is raised whenever the group was found, including when the
                            ' parameter was rejected, the rename hit a duplicate or a lookup
                            ' failed.
                            Core_Base.NeedToResend_Groups = True
                        Else
                            ' An unknown group GUID gets this reply, and the resend flag is not
                            ' raised.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"})
                        End If
                    Else
                        ' The message template comes from Core_Base.Strings and is filled with the
                        ' cashier's login through String.Format.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If

        Catch ex As Exception
            ' Every failure from parsing, splitting or lookups ends here and is logged first.
            Core_Base.ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' Only API_Engine connections get the error reply, which carries the exception
                ' message and the stack trace joined by Core_Base.NewLineConst.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
End Module
End Namespace
