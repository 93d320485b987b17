' Handles the group-option branch of the PHP terminal protocol: the fourth path segment names one
' setting of a GroupInfo, and the routine either reports that setting or changes it. A request
' with a Nothing Value is a read and gets the current value back through SendToPHP wrapped by
' MakePHPanswer. A request with a Value is a write whose payload sits under the "value" key. A
' write must pass the cashier's ProcessGroups permission check and, for most settings, a format or
' lookup check before the group changes; each failure is answered through SendPHPerror with its
' own state. Every reply, good or bad, carries the joined request path, and some setters also
' record a GroupEdit entry through WriteActionLog.
Namespace ZentaLia
Partial Module PHP_Core

    ''' <summary>
    ''' Path must hold at least four segments, because the branch is chosen from Path(3) and a
    ''' shorter list makes that index raise ArgumentOutOfRangeException. Group is edited in place,
    ''' so changes show up for every holder of the same GroupInfo reference. Value decides read
    ''' versus write in most branches, while dict is only handed to CheckPHPkeys by the
    ''' attribute-adding branch. CMD_Level is overwritten for the caller.
    ''' </summary>
    Friend Sub PHP_Group_OptionsInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Group As GroupInfo, SBG As ServiceBG, CIND As CashierInfo, client As System.Net.Sockets.TcpClient, Value As Dictionary(Of String, Object), PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        ' Fixed at 3 and written back through ByRef. The depth tests below compare (BasePathLevel
        ' - 1) with it: BasePathLevel 4 gives 3 <= 3 and proceeds, while BasePathLevel 5 gives 4 >
        ' 3 and jumps to Bad_Path.
        CMD_Level = 3

        ' ToUpper makes the match ignore case, so "ipPool" and "IPPOOL" reach the same branch. Any
        ' name not listed falls to Case Else and gets the Bad_Path reply.
        Select Case Path(3).ToUpper
            ' This branch has no read form and never looks at Value. Its two inputs come through
            ' CheckPHPkeys from dict, and each successful call appends one new attribute.
            Case "ADDRADIUSATTR"
                If (BasePathLevel - 1) <= CMD_Level Then
                    ' Two slots handed to CheckPHPkeys together with the count 2. Once that check
                    ' succeeds, whatever the slots hold becomes the second and third constructor
                    ' arguments of the new attribute.
                    Dim sc As Object() = {"", ""}
                    ' Permission is tested before the key check, so a cashier without
                    ' ProcessGroups gets Permissoins even when the keys would also have failed.
                    If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                        If SBG.CheckPHPkeys(PHPterminl, 2, sc, dict) Then
                            Dim RA As New RADIUS_Attribute_Info(-1, sc(0), sc(1))
                            ' Appended at the end of the group's list with no search for an equal
                            ' entry, so repeating the same request adds another attribute each
                            ' time.
                            Group.RADIUS_Attributes.Add(RA)
                            ' The reply value is the new attribute's GUID, which is also one of
                            ' the entries a later RADIUS_ATTRIBUTES read returns.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(RA.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            ' The log entry names only the cashier and the group. Its detail
                            ' strings are empty, so the attribute's contents are not recorded.
                            WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Read-only listing: Value is never consulted, so a request carrying a value still
            ' just returns the list.
            Case "RADIUS_ATTRIBUTES"
                If (BasePathLevel - 1) <= CMD_Level Then
                    Dim sb As New Text.StringBuilder
                    sb.Append("[")
                    ' Walks from the last index down to 0, so the most recently appended attribute
                    ' comes first. A comma follows every element except index 0, which is written
                    ' last. With GUIDs 5, 7 and 9 at indices 0, 1 and 2, the text becomes
                    ' "[9,7,5]". An empty list skips the loop and sends "[]".
                    For r As Integer = Group.RADIUS_Attributes.Count - 1 To 0 Step -1
                        Dim RA As RADIUS_Attribute_Info = Group.RADIUS_Attributes(r)
                        sb.Append(CStr(RA.GUID) & If(r > 0, ",", ""))
                    Next
                    sb.Append("]")
                    ' The bracketed text is assembled by hand and passed to MakePHPanswer as one
                    ' string value.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(sb.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    sb.Clear() : sb = Nothing
                Else
                    GoTo Bad_Path
                End If
            ' The group stores an interface name, but the client deals in interface GUIDs. A read
            ' turns the stored name into a GUID, and a write turns the sent GUID back into a name.
            Case "BALLANCINGINTERFACE"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' Looked up by the stored OutInterface2 name. When no balanced interface
                        ' matches, the read still reports GoodAction but sends -1 in place of a
                        ' GUID.
                        Dim FI As InterfaceBallanceInfo = FindIndexCore.FindBallancedInterfaceIndex2(Group.OutInterface2)
                        If Not IsNothing(FI) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(FI.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            ' Value("value") uses the dictionary indexer, so a Value without that
                            ' key raises KeyNotFoundException instead of producing an error reply.
                            ' IsNumeric accepts numeric strings such as "12" as well as numeric
                            ' types.
                            If IsNumeric(Value("value")) Then
                                ' The raw Object is handed to the GUID lookup. A numeric GUID with
                                ' no match returns Nothing, which leads to the Not_found reply and
                                ' leaves OutInterface2 unchanged.
                                Dim FI As InterfaceBallanceInfo = FindIndexCore.FindBallancedInterfaceIndexFromGUID2(Value("value"))
                                If Not IsNothing(FI) Then
                                    ' Assigned before the reply and the log. The log's two details
                                    ' are therefore the GUID the client sent and the interface
                                    ' name now stored.
                                    Group.OutInterface2 = FI.InterfaceName
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), Group.OutInterface2, "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Interface not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Free-text setting: a write is gated only by permission, with no format check on the
            ' sent value.
            Case "INFORMATION"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.Information, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            ' This log entry has empty detail strings, so it records that the
                            ' group was edited but not the old or new text.
                            WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                            Group.Information = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Same shape as INFORMATION, applied to ContractPreffix: any value is stored as sent
            ' once permission passes.
            Case "CONTRACTPREFIX"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.ContractPreffix, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                            Group.ContractPreffix = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' IPPOOLFORPPP and IPPOOL run the same steps but read and write different fields,
            ' LinkedPoolGUID2 here and LinkedPoolGUID below.
            Case "IPPOOLFORPPP"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The read returns the stored GUID directly, without checking that a pool
                        ' with it still exists.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.LinkedPoolGUID2, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                ' The sent number must match an existing pool. What gets stored is
                                ' the found pool's GUID rather than the raw input, so this path
                                ' can only store a GUID that FindPoolIndexFromGUID returned.
                                Dim FP As DHCPpool = FindIndexCore.FindPoolIndexFromGUID(Value("value"))
                                If Not IsNothing(FP) Then
                                    Group.LinkedPoolGUID2 = FP.GUID
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    ' Logged after the assignment, so the details are the GUID the
                                    ' client sent and the GUID now held by the group.
                                    WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), Group.LinkedPoolGUID2, "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Pool not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Mirrors IPPOOLFORPPP, including the Not_found reply for an unknown pool and the
            ' Bad_Number reply for non-numeric input.
            Case "IPPOOL"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.LinkedPoolGUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                Dim FP As DHCPpool = FindIndexCore.FindPoolIndexFromGUID(Value("value"))
                                If Not IsNothing(FP) Then
                                    Group.LinkedPoolGUID = FP.GUID
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), Group.LinkedPoolGUID, "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Pool not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Mirrors BALLANCINGINTERFACE, but reads and writes DefInterface. A read reports -1
            ' when the stored name matches no balanced interface.
            Case "LOCALINTERFACE"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        Dim FI As InterfaceBallanceInfo = FindIndexCore.FindBallancedInterfaceIndex2(Group.DefInterface)
                        If Not IsNothing(FI) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(FI.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                Dim FI As InterfaceBallanceInfo = FindIndexCore.FindBallancedInterfaceIndexFromGUID2(Value("value"))
                                If Not IsNothing(FI) Then
                                    Group.DefInterface = FI.InterfaceName
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), Group.DefInterface, "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Interface not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' The profile value must be numeric but is not looked up anywhere, so any number is
            ' stored as sent.
            Case "PPPPROFILEFORSTOPED"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.PPPprofile2, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                ' The log carries empty details here, unlike the pool and
                                ' interface setters, which log the old input and the new stored
                                ' value.
                                WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                                Group.PPPprofile2 = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Same steps as PPPPROFILEFORSTOPED, applied to PPPprofile.
            Case "PPPPROFILE"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.PPPprofile, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                                Group.PPPprofile = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' The protocol flag and the stored field have opposite meanings. A read reports Not
            ' InfineteAdrList, and a write stores Not of the sent value.
            Case "REMOVEBALLANCEADRESSLISTWHENCLIENTOFFLINE"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Not (Group.InfineteAdrList), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            ' The payload is turned into a string with CStr and must pass
                            ' IsBoolean. A failure is answered with Bad_Number, the same state the
                            ' numeric branches use.
                            If CStr(Value("value")).IsBoolean Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                ' Inverted on the way in: sending "true" sets InfineteAdrList to
                                ' False, and a following read reports True again.
                                Group.InfineteAdrList = Not CBool(Value("value"))
                                ' The logged details are the value as sent and the inverted stored
                                ' field, so a request with "true" is logged next to False.
                                WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), Group.InfineteAdrList, "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' This case and the other boolean or numeric setters that follow, except DHCPSERVER,
            ' USERMANAGERCUSTOMER and USERMANAGERPROFILE, run without the BasePathLevel test, so
            ' they also answer on deeper paths. They check the format before the permission, so a
            ' malformed write from a cashier without ProcessGroups gets Bad_Number rather than
            ' Permissoins. They also write no action-log entry.
            Case "USEGUARANTEEDSPEED"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.AbsoluteSpeed, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            ' The Object from the dictionary is assigned directly, relying on
                            ' Visual Basic's implicit conversion to the field's type. A string
                            ' such as "true" has already passed IsBoolean at this point.
                            Group.AbsoluteSpeed = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "GUARANTEEDSPEED"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.AbsoluteSpeedProz, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    ' Only IsNumeric is checked, so any numeric value, including negative and
                    ' fractional ones, goes straight into AbsoluteSpeedProz.
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.AbsoluteSpeedProz = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' The algorithm is exchanged as a bare numeric code with no table of allowed values,
            ' unlike the queue settings further down.
            Case "GUARANTEEDSPEEDALGORITM"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.AbsoluteSpeedType, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.AbsoluteSpeedType = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Same boolean pattern as USEGUARANTEEDSPEED, applied to TotalSpeed.
            Case "USETOTALSPEED"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.TotalSpeed, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.TotalSpeed = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Same numeric pattern as GUARANTEEDSPEED: any number is stored in TotalSpeedProz
            ' without a range check.
            Case "TOTALSPEEDPERCENT"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.TotalSpeedProz, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.TotalSpeedProz = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Inverted like the address-list flag. A read reports Not NoWriteGetway, and sending
            ' "false" stores True in NoWriteGetway.
            Case "WRITEPPPGATEWAY"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Not (Group.NoWriteGetway), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.NoWriteGetway = Not CBool(Value("value"))
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' From here through GETUSERSFIRSTMAC, each case passes a boolean straight through: the
            ' read returns the field and the write stores the sent value with no inversion.
            Case "USEINTERFACESPEEDLIMIT"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.UseInterfaceSpeedLimit, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.UseInterfaceSpeedLimit = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "INPUTTRAFFICWITHOUTPUT"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.InputTrafWithOutput, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.InputTrafWithOutput = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "DISABLEPORTWHENCLIENTBLOCKED"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.ChangePortStatus, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.ChangePortStatus = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "AUTOMATICWEBAUTH"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.PersonalWebAuth, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.PersonalWebAuth = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Same boolean pass-through, applied to WriteToACL.
            Case "WRITECLIENTSTOACL"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.WriteToACL, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.WriteToACL = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Same boolean pass-through, applied to GetUsersFirstMAC.
            Case "GETUSERSFIRSTMAC"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.GetUsersFirstMAC, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.GetUsersFirstMAC = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' DHCP_Server keeps the depth test and the log entry but takes any value, with no
            ' format check.
            Case "DHCPSERVER"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.DHCP_Server, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                            Group.DHCP_Server = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' The queue kind is stored as text but exchanged as a code 0 to 4, using the same
            ' table for reading and writing.
            Case "SIMPLEQUEUEKIND"
                If IsNothing(Value) Then
                    ' Starts at 0, so a stored SQkind that matches none of the five strings is
                    ' reported as 0, the same as "sfq". For example, "pcq" reports 2.
                    Dim val As Integer = 0
                    Select Case Group.SQkind
                        Case "sfq" : val = 0
                        Case "pfifo" : val = 1
                        Case "pcq" : val = 2
                        Case "cake" : val = 3
                        Case "codel" : val = 4
                    End Select
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(val, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            ' CInt rounds a fractional input to the nearest integer, with ties
                            ' going to the even one: "2.5" gives 2 (pcq) and "3.5" gives 4
                            ' (codel). A numeric value outside Integer range makes CInt throw
                            ' OverflowException instead of producing a reply.
                            Select Case CInt(Value("value"))
                                Case 0 : Group.SQkind = "sfq"
                                Case 1 : Group.SQkind = "pfifo"
                                Case 2 : Group.SQkind = "pcq"
                                Case 3 : Group.SQkind = "cake"
                                Case 4 : Group.SQkind = "codel"
                                ' Codes outside 0 to 4 get Invalid_data, and Exit Sub skips the OK
                                ' reply, leaving SQkind as it was.
                                Case Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    Exit Sub
                            End Select
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "SIMPLEQUEUETOTALQUEUETYPE"
                If IsNothing(Value) Then
                    ' Starts at 5, so a stored TotalQueueType matching none of the eight names is
                    ' reported as 5, the same as "MikroBILL_SFQ".
                    Dim val As Integer = 5
                    Select Case Group.TotalQueueType
                        Case "default" : val = 0
                        Case "default-small" : val = 1
                        Case "ethernet-default" : val = 2
                        Case "hotspot-default" : val = 3
                        Case "MikroBILL_PFIFO" : val = 4
                        Case "MikroBILL_SFQ" : val = 5
                        Case "MikroBILL_CAKE" : val = 6
                        Case "MikroBILL_CODEL" : val = 7
                    End Select
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(val, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            ' Valid codes run from 0 to 7 in the same order as the read table
                            ' above. CInt rounding applies as in SIMPLEQUEUEKIND.
                            Select Case CInt(Value("value"))
                                Case 0 : Group.TotalQueueType = "default"
                                Case 1 : Group.TotalQueueType = "default-small"
                                Case 2 : Group.TotalQueueType = "ethernet-default"
                                Case 3 : Group.TotalQueueType = "hotspot-default"
                                Case 4 : Group.TotalQueueType = "MikroBILL_PFIFO"
                                Case 5 : Group.TotalQueueType = "MikroBILL_SFQ"
                                Case 6 : Group.TotalQueueType = "MikroBILL_CAKE"
                                Case 7 : Group.TotalQueueType = "MikroBILL_CODEL"
                                ' An out-of-range code returns Invalid_data and exits before the
                                ' OK reply, so TotalQueueType keeps its old value.
                                Case Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    Exit Sub
                            End Select
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Same boolean pass-through, applied to SyncToUserManager.
            Case "SYNCTOUSERMANAGER"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.SyncToUserManager, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.SyncToUserManager = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Free-text setting with the depth test and a log entry that has empty details. Any
            ' value is stored once permission passes.
            Case "USERMANAGERCUSTOMER"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.UserManagerCustomer, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                            Group.UserManagerCustomer = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Same shape as USERMANAGERCUSTOMER, applied to UserManagerProfile.
            Case "USERMANAGERPROFILE"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.UserManagerProfile, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")
                            Group.UserManagerProfile = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                Else
                    GoTo Bad_Path
                End If
            ' Same boolean pass-through, applied to UserManagerChangeUserState, with no depth test
            ' and no log entry.
            Case "USERMANAGERCHANGEUSERSTATE"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.UserManagerChangeUserState, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                            Group.UserManagerChangeUserState = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case Else
' Reached by any unmatched command and by the GoTo from every branch whose depth test fails. Both
' cases send the same Bad_Path reply with "Unknown path!".
Bad_Path:
                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                Exit Sub

        End Select

    End Sub

End Module
End Namespace
