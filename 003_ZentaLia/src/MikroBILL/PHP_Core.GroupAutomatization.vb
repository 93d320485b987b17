' Serves the group-automation part of the PHP terminal command tree: the fourth path segment picks
' a setting of the given group, and each branch either reports that setting or changes it in
' place. A Nothing Value means a read; otherwise the new value comes from Value("value"), and
' changes are gated by the cashier's ProcessGroups permission. Every reply and error goes back to
' the terminal through SBG and echoes the request path joined with dots, with trailing dots
' trimmed. A branch that does not reach its Exit Sub falls through to the single Unknown path
' error at the end, and that includes a matched name whose depth check fails.
Imports System.Net.Sockets
Imports MikroBILL.FindIndexCore
Imports MikroBILL.ServiceBG

Namespace ZentaLia
Partial Module PHP_Core

    ''' <summary>
    ''' Group is changed directly, so a write takes effect on the live group object. CMD_Level is
    ''' ByRef and tells the caller how deep into Path this handler read.
    ''' </summary>
    Friend Sub PHP_Group_AutomatizationInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, ByVal Group As Settings.GroupInfo, ByVal SBG As ServiceBG, ByVal CIND As Settings.CashierInfo, ByVal client As TcpClient, ByVal Value As Dictionary(Of String, Object), PHPterminl As Settings.ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        ' Index 3 is the segment switched on below. The caller sees this value because CMD_Level
        ' is passed ByRef.
        CMD_Level = 3
        ' ToUpper makes segment names case-insensitive, so "onScript" and "ONSCRIPT" reach the
        ' same branch.
        Select Case Path(3).ToUpper
            Case "ADDAUTOADDCLIENTSRANGE"
                ' The depth test lets the command through only when the path goes no deeper than
                ' this level. For example, BasePathLevel 4 gives 3 <= 3 and passes, while
                ' BasePathLevel 5 gives 4 > 3 and falls through to the Unknown path error.
                If BasePathLevel - 1 <= CMD_Level Then
                    ' The two slots are handed to CheckPHPkeys with a count of 2. Their contents
                    ' then become the first and second bounds of the new range.
                    Dim PHPcheck() As Object = {"", ""}
                    ' For adding a range, permission is checked before the fields are validated.
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                        'Check fields
                        If SBG.CheckPHPkeys(PHPterminl, 2, PHPcheck, dict) Then
                            'Create
                            Dim newRange As New IPRange(PHPcheck(0), PHPcheck(1), 0)
                            ' The new range is appended to the group's list. Its GUID is returned
                            ' so the terminal can address the range later through AUTOADDRANGES or
                            ' REMOVEAUTOADDCLIENTSRANGE.
                            Group.AutoAddRanges.Add(newRange)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(newRange.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                            ' The log entry is written after the reply has been sent. Among the
                            ' range commands in this handler, only the add is logged.
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.GroupEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, "", "", "")

                        Else
                            ' Invalid_data is returned whenever CheckPHPkeys reports False, and in
                            ' that case nothing is added to the group.
                            SBG.SendPHPerror(PHPterminl, PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Else
                        'Request permission
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    ' Exit Sub sits inside the depth test, so a request that is too deep skips it
                    ' and ends in the Unknown path error.
                    Exit Sub
                End If


            ' Unlike the add, removal has no depth test, and every outcome ends at the Exit Sub
            ' below.
            Case "REMOVEAUTOADDCLIENTSRANGE"
                If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                    ' IsNothing is checked before Value is indexed. A missing value or a
                    ' non-numeric one such as "abc" gets Bad_Number, because range GUIDs are
                    ' expected to be numeric.
                    If Not IsNothing(Value) AndAlso IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                            ' The lookup searches only this group's ranges, so a GUID that belongs
                            ' to another group is reported as not found.
                            Dim newRange As IPRange = FindIPRangeFromGUID(Value("value"), Group)
                            If Not IsNothing(newRange) Then
                                ' Removal is not written to the action log, unlike the add.
                                Group.AutoAddRanges.Remove(newRange)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                ' When the GUID is numeric but matches no range, the group is left
                                ' unchanged and a Not_found error is sent.
                                SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "IP range not found!")
                            End If
                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                Else
                    'Request permission
                    SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If
                Exit Sub


            ' AUTOADDRANGES either lists the group's ranges or addresses a single range by the
            ' GUID in the next segment.
            Case "AUTOADDRANGES"
                ' The level is raised to 4 because the fifth segment, Path(4), now decides the
                ' action. The caller sees this new depth.
                CMD_Level = 4
                ' An empty fifth segment means the request asks for the list of ranges.
                If Path(4).Length = 0 Then
                    ' The depth test applies only to the list request. If the list path is too
                    ' deep, it skips the Exit Sub and ends in Unknown path.
                    If BasePathLevel - 1 <= CMD_Level Then
                        Dim resp As New Text.StringBuilder
                        resp.Append("[")
                        ' The loop walks the ranges from the last to the first, so the reply lists
                        ' them in reverse insertion order.
                        For n = Group.AutoAddRanges.Count - 1 To 0 Step -1
                            ' A comma is added after every element except index 0, which comes
                            ' last. For example, GUIDs 5, 7 and 9 at indexes 0 to 2 give
                            ' "[9,7,5]", and an empty list gives "[]".
                            resp.Append(Group.AutoAddRanges(n).GUID & If(n > 0, ",", ""))
                        Next
                        resp.Append("]")
                        ' The bracketed list is sent as one string value inside a GoodAction
                        ' answer.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(resp.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        resp.Clear()
                        resp = Nothing
                        Exit Sub
                    End If
                Else
                    ' A non-numeric fifth segment is rejected with Bad_Number before any
                    ' permission check or lookup happens.
                    If IsNumeric(Path(4)) Then
                        ' Reading a single range's bounds requires ProcessGroups here, while
                        ' listing the ranges does not.
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then

                            ' The path segment itself is used as the GUID and searched only within
                            ' this group.
                            Dim newRange As IPRange = FindIPRangeFromGUID(Path(4), Group)
                            If Not IsNothing(newRange) Then

                                ' The sixth segment, Path(5), selects which bound of the range is
                                ' read or written.
                                Select Case Path(5).ToUpper
                                    Case "FIRSTIP"
                                        If IsNothing(Value) Then
                                            ' A read returns IP1, while a write below assigns
                                            ' StartIP, so reads and writes go through different
                                            ' members of IPRange.
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(newRange.IP1, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                                                ' The submitted value is assigned without any format
                                                ' check. Any further validation is left to IPRange.
                                                newRange.StartIP = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                'Request permission
                                                SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "LASTIP"
                                        If IsNothing(Value) Then
                                            ' The read returns IP2, while the write below assigns
                                            ' StopIP.
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(newRange.IP2, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                                                ' As with the first bound, the submitted value is
                                                ' stored without a format check.
                                                newRange.StopIP = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                'Request permission
                                                SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case Else
                                        ' An unknown field name is answered here with Bad_Path.
                                        ' The Exit Sub below still runs, so only one error is
                                        ' sent.
                                        SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                                End Select

                            Else
                                ' The GUID is numeric but matches none of this group's ranges.
                                SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "IP range not found!")
                            End If


                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        ' The same Bad_Number error code is used here for a range GUID that is not
                        ' numeric.
                        SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                    ' This Exit Sub covers every single-range request. Only a list request that is
                    ' too deep continues on to Unknown path.
                    Exit Sub
                End If

            ' AUTOADDCLIENTS has no depth test, and reading its value needs no permission.
            Case "AUTOADDCLIENTS"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.AutoAdd, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                Else
                    ' For boolean settings the type is checked before the permission. A cashier
                    ' without the permission who sends a non-boolean therefore gets Bad_Number,
                    ' not a permission error.
                    If IsBoolean(Value("value")) Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                            ' The boolean arrives as an Object and is converted by Visual Basic
                            ' when it is assigned to AutoAdd.
                            Group.AutoAdd = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        ' A non-boolean value is reported with the Bad_Number state.
                        SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                End If
                Exit Sub


            ' Reading OFFSCRIPT reports the linked script only if it still exists. Setting it
            ' links an existing script and logs the change.
            Case "OFFSCRIPT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The stored GUID is resolved against the known scripts so that a link to
                        ' a script that no longer exists is not reported as valid.
                        Dim Script As ScriptInfo = FindScriptFromGUID2(Group.LinkedOffScriptGUID)
                        If Not IsNothing(Script) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.LinkedOffScriptGUID, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            ' -1 is returned when the linked GUID matches no script, including
                            ' when the script has been removed since it was linked.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        End If
                    Else
                        ' Here the permission is checked before the value's type, which is the
                        ' reverse of the order used for the boolean settings.
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                'Check script
                                Dim Script As ScriptInfo = FindScriptFromGUID2(Value("value"))
                                If Script IsNot Nothing Then
                                    ' The GUID stored is the one from the script that was found,
                                    ' not the raw submitted value.
                                    Group.LinkedOffScriptGUID = Script.GUID
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                                    ' The submitted value goes into the log in the argument that
                                    ' the range-add entry leaves empty.
                                    Core_Base.WriteActionLog(Core_Base.InitiatorAction.GroupEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Scripts not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If


            ' ONSCRIPT follows the same read, validate, store and log sequence as OFFSCRIPT, but
            ' it uses LinkedOnScriptGUID.
            Case "ONSCRIPT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' As with the off script, a link that no longer resolves is read back as
                        ' -1 and not as the stored GUID.
                        Dim Script As ScriptInfo = FindScriptFromGUID2(Group.LinkedOnScriptGUID)
                        If Not IsNothing(Script) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.LinkedOnScriptGUID, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        End If
                    Else
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                'Check script
                                Dim Script As ScriptInfo = FindScriptFromGUID2(Value("value"))
                                If Script IsNot Nothing Then
                                    Group.LinkedOnScriptGUID = Script.GUID
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                                    Core_Base.WriteActionLog(Core_Base.InitiatorAction.GroupEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Scripts not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If

            ' TELNETCONNECTION follows the same pattern as the script links, but it resolves
            ' telnet connection profiles instead of scripts.
            Case "TELNETCONNECTION"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The variable named Script holds a telnet profile. A stored GUID that
                        ' matches no profile is read back as -1.
                        Dim Script As Settings.TelnetConnectionInfo = FindTelnetIndexFromGUID2(Group.TelnetConnection)
                        If Not IsNothing(Script) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.TelnetConnection, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        End If
                    Else
                        'Set Telnet profiles
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                            If IsNumeric(Value("value")) Then
                                'Check telnet profile
                                Dim Profile As Settings.TelnetConnectionInfo = FindTelnetIndexFromGUID2(Value("value"))
                                If Profile IsNot Nothing Then
                                    Group.TelnetConnection = Profile.GUID
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                                    Core_Base.WriteActionLog(Core_Base.InitiatorAction.GroupEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Group.GUID, 0, Value("value"), "", "")
                                Else
                                    ' A missing profile is answered with the same error text that
                                    ' the script branches use.
                                    SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Scripts not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If

            ' The command lists are not type-checked, so whatever object comes in Value("value")
            ' is stored. These changes are not logged.
            Case "TELNETOFFCOMMANDS"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.TelnetOffCommands, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                        ' The value is assigned as it arrives, with no check on its type or
                        ' content.
                        Group.TelnetOffCommands = Value("value")
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                    Else
                        'Request permission
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
                Exit Sub


            ' TELNETONCOMMANDS mirrors TELNETOFFCOMMANDS, storing its value unchecked and without
            ' a log entry.
            Case "TELNETONCOMMANDS"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.TelnetOnCommands, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                        Group.TelnetOnCommands = Value("value")
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                    Else
                        'Request permission
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
                Exit Sub


            ' USESCRIPTS uses the boolean pattern: no depth test, a read needs no permission, and
            ' the type is checked before the permission.
            Case "USESCRIPTS"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.UseScript, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                Else
                    If IsBoolean(Value("value")) Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                            Group.UseScript = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                End If
                Exit Sub


            ' USETELNETS follows the same boolean pattern for the UseTelnet flag.
            Case "USETELNETS"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Group.UseTelnet, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                Else
                    If IsBoolean(Value("value")) Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then
                            Group.UseTelnet = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            'Request permission
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                End If
                Exit Sub

        End Select
        ' Control reaches this line for any unmatched segment name, and also for
        ' ADDAUTOADDCLIENTSRANGE, AUTOADDRANGES listing, OFFSCRIPT, ONSCRIPT and TELNETCONNECTION
        ' when their depth test fails.
        SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")

    End Sub

End Module

End Namespace
