' Handles tariff option commands from a PHP terminal, where the fourth path segment picks one
' tariff setting to read or change. A request with no Value dictionary reads the current setting,
' and reads need no permission. A non-null Value is a write: it needs the ProcessTarifs
' permission, is checked against the rules for that setting, is applied to the shared TarifInfo,
' and is recorded with WriteActionLog. Every reply goes back through SBG, either as MakePHPanswer
' or as SendPHPerror, and carries the request path joined with dots.
Imports System.Net.Sockets
Imports MikroBILL.Settings
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Text
Imports System.Web
Imports MikroBILL.Core_Base
Namespace ZentaLia
Partial Module PHP_Core

    ''' <summary>
    ''' Sets the ByRef CMD_Level to 3, so the caller also sees 3 afterwards, then uses Path(3) as
    ''' the command name, compared without regard to case. Each branch first checks BasePathLevel:
    ''' when BasePathLevel - 1 is greater than 3, the path has more segments than a tariff option
    ''' takes. For example, BasePathLevel 5 gives 4 &gt; 3 and jumps to the shared Err1 Bad_Path
    ''' reply, while BasePathLevel 4 gives 3 &gt; 3, which is false, so the branch runs.
    ''' </summary>
    Friend Sub PHP_Tariff_OptionsInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Tariff As TarifInfo, SBG As ServiceBG, CIND As CashierInfo, client As Net.Sockets.TcpClient, Value As Dictionary(Of String, Object), PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        CMD_Level = 3
        Select Case Path(CMD_Level).ToUpper
            Case "ADDRADIUSATTR"
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                ' The two empty slots are handed to CheckPHPkeys with the expected count 2 and the
                ' request dict. The new attribute is built from ValueObjs(0) and ValueObjs(1) only
                ' after that check returns True.
                Dim ValueObjs() = {"", ""}
                ' Adding an attribute is always a write, so the permission is checked even though
                ' no Value is examined.
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If SBG.CheckPHPkeys(PHPterminl, 2, ValueObjs, dict) Then
                        ' The new attribute is built with -1 as its first argument, and the reply
                        ' carries the attribute's own GUID so the terminal can refer to it later.
                        Dim ra = New RADIUS_Attribute_Info(-1, ValueObjs(0), ValueObjs(1))
                        Tariff.RADIUS_Attributes.Add(ra)
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ra.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                    Else
                        ' Key validation failed, so the attribute list is left untouched.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                End If
            ' Read-only listing with no permission check. The result is a bracketed,
            ' comma-separated list of attribute GUIDs.
            Case "RADIUS_ATTRIBUTES"
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                Dim s = New System.Text.StringBuilder
                s.Append("[")
                ' Walks the list backwards, so GUIDs come out newest-added first. With three
                ' attributes at indexes 0, 1 and 2 the output is "[g2,g1,g0]": a comma follows
                ' every element except the one at index 0. An empty list gives "[]".
                For i As Integer = Tariff.RADIUS_Attributes.Count - 1 To 0 Step -1
                    Dim ra As RADIUS_Attribute_Info = Tariff.RADIUS_Attributes(i)
                    s.Append(ra.GUID & If(i > 0, ",", ""))
                Next
                s.Append("]")
                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(s.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                ' Clears the builder and drops the reference once the answer text has been sent.
                s.Clear()
                s = Nothing
            Case "TARIFFDESCRIPTION" ''Базовое имя тарифа
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TarifDescr, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' The only check is that the "value" entry is not Nothing. If the key is
                        ' missing entirely, the Dictionary indexer throws before this test can
                        ' pass or fail.
                        If Not IsNothing(Value("value")) Then
                            ' The OK reply and the log entry both happen before the field is
                            ' assigned on the line after them.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                            Tariff.TarifDescr = Value("value")
                        Else
                            ' Reports a missing value as Bad_Number, the same error code the
                            ' numeric options use.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "PPPPROFILEFORSTOPED" '' Профиль Mikrotik для NAS терминированных на клиента 
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PPPprofile2, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' The profile value must pass IsNumeric before it is stored. A non-numeric
                        ' text is rejected with Bad_Number and leaves PPPprofile2 unchanged.
                        If IsNumeric(Value("value")) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                            Tariff.PPPprofile2 = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "PPPPROFILE" '' Профиль Mikrotik
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PPPprofile, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' Applies the same IsNumeric rule as the stopped-client profile above,
                        ' this time to PPPprofile.
                        If IsNumeric(Value("value")) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                            Tariff.PPPprofile = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "WRITEPPPGATEWAY" '' Писать в Mikrotik
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    ' The stored flag is negative (NoWriteGetway), so reads report its inverse. A
                    ' stored False is sent to the terminal as True.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Not Tariff.NoWriteGetway, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' The text must pass the IsBoolean check before CBool runs, so CBool is
                        ' never reached with text it cannot convert.
                        If CStr(Value("value")).IsBoolean Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            ' Logs the requested value next to the stored NoWriteGetway flag as it
                            ' was before the change. Because the stored flag is inverted, a
                            ' request of "true" is logged beside the previous negative flag.
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, , Value("value"), Tariff.NoWriteGetway)
                            ' Inverts the request on the way in: "true" stores NoWriteGetway =
                            ' False, and "false" stores True.
                            Tariff.NoWriteGetway = Not CBool(Value("value"))
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "MAKESTATICMACONLY" '' Только статика по MAC
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MakeStaticMACOnly, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If CStr(Value("value")).IsBoolean Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, , Value("value"), Tariff.MakeStaticMACOnly)
                            ' Unlike the gateway flag, this one is stored exactly as sent.
                            Tariff.MakeStaticMACOnly = CBool(Value("value"))
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "LOCALINTERFACE" '' Локальный интерфейс подстановки абонентов (Входящий)
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    ' The tariff keeps the incoming interface by name. A read turns that name into
                    ' the balanced-interface entry's GUID, which is the identifier the terminal
                    ' works with.
                    Dim n = FindIndexCore.FindBallancedInterfaceIndex2(Tariff.DefInterface)
                    If Not IsNothing(n) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(n.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                    Else
                        ' No matching interface entry is reported as -1 with a GoodAction state,
                        ' not as an error.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                    End If
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If IsNumeric(Value("value")) Then
                            ' A write takes a GUID, not a name. CLng rounds a fractional numeric
                            ' text, so "7.6" passes IsNumeric and is looked up as 8.
                            Dim w = FindIndexCore.FindBallancedInterfaceIndexFromGUID2(CLng(Value("value")))
                            If Not IsNothing(w) Then
                                ' Stores the resolved entry's InterfaceName, not the GUID that was
                                ' sent. Later reads reach the GUID again through the name lookup
                                ' above.
                                Tariff.DefInterface = w.InterfaceName
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                ' Logged after the assignment, so the last log argument is already
                                ' the new interface name.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, , Value("value"), Tariff.DefInterface)
                            Else
                                ' An unknown GUID leaves DefInterface unchanged and answers
                                ' Not_found.
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "BALLANCINGINTERFACE" '' Интерфейс подброса аунтифицированных абонентов (исходящий)
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    ' Same name-to-GUID translation as LOCALINTERFACE, applied to the outgoing
                    ' interface OutInterface.
                    Dim n = FindIndexCore.FindBallancedInterfaceIndex2(Tariff.OutInterface)
                    If Not IsNothing(n) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(n.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                    Else
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                    End If
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If IsNumeric(Value("value")) Then
                            ' The GUID is resolved against the same balanced-interface table that
                            ' LOCALINTERFACE uses.
                            Dim w = FindIndexCore.FindBallancedInterfaceIndexFromGUID2(CLng(Value("value")))
                            If Not IsNothing(w) Then
                                ' Only the InterfaceName of the matched entry is kept on the
                                ' tariff.
                                Tariff.OutInterface = w.InterfaceName
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, , Value("value"), Tariff.OutInterface)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "IPPOOLFORPPP"
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    ' Pool links are stored as GUIDs, so a read returns LinkedPoolGUID2 directly
                    ' without a lookup, even if that pool no longer resolves.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.LinkedPoolGUID2, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If IsNumeric(Value("value")) Then
                            ' The sent GUID must match an existing pool. The stored value is taken
                            ' from the found entry's GUID, not from the raw request text.
                            Dim p = FindIndexCore.FindPoolIndexFromGUID(CLng(Value("value")))
                            If Not IsNothing(p) Then
                                Tariff.LinkedPoolGUID2 = p.GUID
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                ' Logged after the assignment, so the old and new arguments are
                                ' both the new pool GUID.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, , Value("value"), Tariff.LinkedPoolGUID2)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Pool not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "IPPOOL"
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    ' Same handling as IPPOOLFORPPP, but for the other pool link, LinkedPoolGUID.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.LinkedPoolGUID, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If IsNumeric(Value("value")) Then
                            ' Writes are rejected with Not_found unless FindPoolIndexFromGUID
                            ' finds a pool for the rounded GUID.
                            Dim p = FindIndexCore.FindPoolIndexFromGUID(CLng(Value("value")))
                            If Not IsNothing(p) Then
                                Tariff.LinkedPoolGUID = p.GUID
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, , Value("value"), Tariff.LinkedPoolGUID)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Pool not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "INFORMATION"
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    ' Free-text field: a read returns the stored text as it is.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.Information, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' No check is made on the value here, so whatever the "value" entry holds,
                        ' including Nothing, is assigned after the OK reply and the log entry.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                        Tariff.Information = Value("value")
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "CONTRACTPREFIX"
                If BasePathLevel - 1 > CMD_Level Then GoTo Err1
                If IsNothing(Value) Then
                    ' Reads return the contract prefix stored on the tariff.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.ContractPreffix, MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' As with INFORMATION, any "value" entry is accepted without checking its
                        ' content.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                        Tariff.ContractPreffix = Value("value")
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Unknown command names end up here, and so does every over-long path that jumped to
            ' Err1 from a branch above. All of them get a single Bad_Path reply.
            Case Else
Err1:
                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, MyJoin(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
        End Select
    End Sub

End Module
End Namespace
