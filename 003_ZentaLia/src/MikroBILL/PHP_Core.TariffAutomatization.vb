' Handles cashier API requests that read or change a tariff's automation settings, with the fourth
' path segment choosing the setting. In each branch a Nothing Value means a read, answered with
' the current setting, and a Value carrying a "value" entry means a write. A write is validated,
' checked against the cashier's ProcessTarifs permission and stored on the Tariff object, and the
' reply is "OK". Script, telnet and IP range links are stored as GUIDs and resolved through lookup
' helpers before they are accepted. Every reply or error goes back to the PHP terminal through
' SBG, tagged with the request path, and some edits also write an action log entry.
Imports System.Net.Sockets
Imports MikroBILL.Settings
Imports System.Text
Imports System.IO
Imports System.Net.Mail

Imports Renci.SshNet
Imports Newtonsoft.Json.Linq
Imports MikroBILL.Log
Imports MikroBILL.Settings.ServicesInfo
Imports MikroBILL.Services

Namespace ZentaLia
Partial Module PHP_Core
    ''' <summary>
    ''' Path must hold at least four entries, since Path(3) is read at once, and the AUTOADDRANGES
    ''' branch also reads Path(4) and Path(5). A shorter list throws ArgumentOutOfRangeException.
    ''' Path, CMD_Level and BasePathLevel are ByRef, so the caller sees the CMD_Level this handler
    ''' sets. For writes, Value must contain the key "value", or the Dictionary indexer throws
    ''' KeyNotFoundException. dict is used only by the range-add branch.
    ''' </summary>
    Friend Sub PHP_Tariff_AutomatizationInfo(ByRef Path As List(Of String),
                                  ByRef CMD_Level As Integer,
                                  Tariff As TarifInfo,
                                  SBG As ServiceBG,
                                  CIND As CashierInfo,
                                  client As TcpClient,
                                  Value As Dictionary(Of String, Object),
                                  PHPterminl As ConnectedPHPTerminalInfo,
                                  ByRef BasePathLevel As Integer,
                                  dict As Dictionary(Of String, Object))
        ' Records that segment index 3 is the one consumed here. Branches compare it with
        ' BasePathLevel to reject requests that go deeper than the handler understands.
        CMD_Level = 3
        ' ToUpper makes segment matching case-insensitive, so "offScript" and "OFFSCRIPT" reach
        ' the same branch.
        Select Case Path(3).ToUpper
            Case "AUTOADDCLIENTS"
                ' A missing Value turns the request into a read, and the current flag is returned
                ' unchanged.
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.AutoAddClients, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    ' The input is validated before the permission check. A non-boolean value
                    ' therefore yields Bad_Number even for a cashier without ProcessTarifs.
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            ' The assignment relies on VB's implicit conversion from Object;
                            ' IsBoolean has already accepted the string form.
                            Tariff.AutoAddClients = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "OFFSCRIPT"
                ' The path is accepted only when BasePathLevel - 1 does not exceed CMD_Level. For
                ' example, with CMD_Level 3, a BasePathLevel of 4 passes (3 <= 3), while 5 fails
                ' (4 <= 3 is false) and gets Bad_Path.
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' On a read the stored GUID is resolved first, so a link to a script that
                        ' no longer resolves is reported as -1 instead of the stale GUID.
                        Dim SC = FindScriptFromGUID2(Tariff.LinkedOffScriptGUID)
                        If Not IsNothing(SC) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.LinkedOffScriptGUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        ' For writes, permission is checked before the value is parsed. Without
                        ' ProcessTarifs the request ends here, whatever the payload holds.
                        If Not CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            Return
                        End If
                        If IsNumeric(Value("value")) Then
                            ' IsNumeric has accepted the text, and CLng converts it to the GUID to
                            ' look up. A value such as "12.7" passes IsNumeric and CLng rounds it
                            ' to 13.
                            Dim SC2 = FindScriptFromGUID2(CLng(Value("value")))
                            If Not IsNothing(SC2) Then
                                ' The GUID stored comes from the resolved script object, not the
                                ' raw input, so only existing scripts can be linked.
                                Tariff.LinkedOffScriptGUID = SC2.GUID
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                ' The raw input string is logged as the new value under the
                                ' cashier's GUID and the tariff's GUID.
                                WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")), "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Scripts not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                End If
            ' Mirrors OFFSCRIPT exactly, but reads and writes LinkedOnScriptGUID.
            Case "ONSCRIPT"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' As in OFFSCRIPT, an unresolvable stored GUID is reported as -1.
                        Dim SC = FindScriptFromGUID2(Tariff.LinkedOnScriptGUID)
                        If Not IsNothing(SC) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.LinkedOnScriptGUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If Not CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            Return
                        End If
                        If IsNumeric(Value("value")) Then
                            ' Same CLng conversion and lookup as the off-script branch. The GUID
                            ' is stored only when FindScriptFromGUID2 returns an object.
                            Dim SC2 = FindScriptFromGUID2(CLng(Value("value")))
                            If Not IsNothing(SC2) Then
                                Tariff.LinkedOnScriptGUID = SC2.GUID
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")), "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Scripts not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                End If
            Case "PPPCALLERID"
                ' Reads return the stored CallerIDMode number as is.
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.CallerIDMode, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            ' CInt rounds fractional input to the nearest even integer. For
                            ' example, "2.5" becomes 2 and "3.5" becomes 4. The value is not
                            ' checked against any allowed set of modes here.
                            Tariff.CallerIDMode = CInt(Value("value"))
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Same read/write pattern as the script links, but the GUID is resolved with
            ' FindTelnetIndexFromGUID2 and stored in TelnetConnection.
            Case "TELNETCONNECTION"
                If (BasePathLevel - 1) <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' A stored telnet GUID that no longer resolves is answered with -1.
                        Dim SC = FindTelnetIndexFromGUID2(Tariff.TelnetConnection)
                        If Not IsNothing(SC) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TelnetConnection, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If Not CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            Return
                        End If
                        If IsNumeric(Value("value")) Then
                            Dim SC2 = FindTelnetIndexFromGUID2(CLng(Value("value")))
                            If Not IsNothing(SC2) Then
                                ' The resolved object's GUID is stored. The not-found error below
                                ' reuses the "Scripts not found!" text that the script branches
                                ' send.
                                Tariff.TelnetConnection = SC2.GUID
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")), "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Scripts not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                End If
            Case "TELNETOFFCOMMANDS"
                ' The command text is returned exactly as stored.
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TelnetOffCommands, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                        ' Any value is accepted after CStr, including an empty string, with no
                        ' format check. This write is not action-logged.
                        Tariff.TelnetOffCommands = CStr(Value("value"))
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "TELNETONCOMMANDS"
                ' Same as TELNETOFFCOMMANDS, but for the text kept in TelnetOnCommands.
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TelnetOnCommands, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                        ' Stored verbatim after CStr. No validation or action log applies here.
                        Tariff.TelnetOnCommands = CStr(Value("value"))
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            Case "USESCRIPTS"
                ' Reads return the UseScript flag.
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.UseScript, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    ' IsBoolean gates the write, and CBool then converts the accepted value.
                    ' Anything else is answered with Bad_Number.
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            Tariff.UseScript = CBool(Value("value"))
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "USETELNETS"
                ' Reads return the UseTelnet flag.
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.UseTelnet, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    ' Same boolean gate as USESCRIPTS. A rejected value gets Bad_Number before
                    ' permission is considered.
                    If CStr(Value("value")).IsBoolean Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            Tariff.UseTelnet = CBool(Value("value"))
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If

            Case "ADDAUTOADDCLIENTSRANGE"
                ' /api/cashier/tariffs/form/automatization/addAutoAddClientsRange 2
                ' value1, value2
                'Add range(FirstIP, LastIP) with GUID
                If (BasePathLevel - 1) <= CMD_Level Then
                    ' Two placeholder slots that CheckPHPkeys fills with the two range endpoints
                    ' taken from dict. Their order gives first IP then last IP.
                    Dim ARR() As Object = {"", ""}
                    If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                        ' The permission check comes before key validation. A caller without
                        ' ProcessTarifs gets a permissions error even when the keys are malformed.
                        If SBG.CheckPHPkeys(PHPterminl, 2, ARR, dict) Then
                            ' The third constructor argument is 0. The reply sends back the new
                            ' range's GUID, which later AUTOADDRANGES and REMOVE requests use to
                            ' address it.
                            Dim IPR = New IPRange(CStr(ARR(0)), CStr(ARR(1)), 0)
                            Tariff.AutoAddRanges.Add(IPR)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPR.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                End If
            ' This branch has no BasePathLevel check, unlike ADDAUTOADDCLIENTSRANGE. The GUID to
            ' remove is taken from Value("value"), not from the path.
            Case "REMOVEAUTOADDCLIENTSRANGE"
                'Remove range(FirstIP, LastIP) with GUID
                If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                    ' AndAlso short-circuits, so Value("value") is read only when Value exists. A
                    ' missing Value gets Bad_Number instead of throwing.
                    If Not IsNothing(Value) AndAlso IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            ' FindIPRangeFromGUID searches this tariff's ranges for the given
                            ' GUID. Nothing means no match, and the list is then left unchanged.
                            Dim IPRA = FindIPRangeFromGUID(CLng(Value("value")), Tariff)
                            If Not IsNothing(IPRA) Then
                                ' The range object found is removed from AutoAddRanges. No action
                                ' log entry is written here.
                                Tariff.AutoAddRanges.Remove(IPRA)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "IP range not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If
            Case "AUTOADDRANGES"
                ' The range branches consume one more segment, so CMD_Level becomes 4 for both the
                ' depth check and the caller.
                CMD_Level = 4
                ' An empty fifth segment asks for the list of range GUIDs. Anything else is
                ' treated as the GUID of one range.
                If Path(4).Length = 0 Then
                    If (BasePathLevel - 1) <= CMD_Level Then
                        Dim S2 As New StringBuilder
                        S2.Append("[")
                        ' The list is walked from the last index down to 0, so GUIDs come out in
                        ' reverse order of storage. A comma follows every entry except index 0,
                        ' which is written last. Ranges with GUIDs 10, 20, 30 at indices 0 to 2
                        ' give "[30,20,10]", and an empty list gives "[]".
                        For i1 = Tariff.AutoAddRanges.Count - 1 To 0 Step -1
                            S2.Append(Tariff.AutoAddRanges(i1).GUID & If(i1 > 0, ",", ""))
                        Next
                        S2.Append("]")
                        ' The bracketed list is sent as a single string value.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(S2.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        S2.Clear() : S2 = Nothing
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                    End If
                Else
                    If IsNumeric(Path(4)) Then
                        ' Here ProcessTarifs is required for reads too, since the check wraps both
                        ' the FIRSTIP/LASTIP reads and the writes.
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            ' CLng converts the numeric path segment to the range GUID, which is
                            ' then looked up within this tariff only.
                            Dim IPRA = FindIPRangeFromGUID(CLng(Path(4)), Tariff)
                            If Not IsNothing(IPRA) Then
                                ' Path(5) must exist. A path that stops at the GUID throws
                                ' ArgumentOutOfRangeException instead of getting an error reply.
                                Select Case Path(5).ToUpper
                                    Case "FIRSTIP"
                                        If IsNothing(Value) Then
                                            ' Reads return IP1, while the write below assigns
                                            ' StartIP. The relationship between the two is defined
                                            ' in IPRange.
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPRA.IP1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                        Else
                                            If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                                                ' The string is assigned without an IP format check
                                                ' in this method, and the permission is checked a
                                                ' second time.
                                                IPRA.StartIP = CStr(Value("value"))
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case "LASTIP"
                                        If IsNothing(Value) Then
                                            ' Reads return IP2, while the write below assigns
                                            ' StopIP.
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(IPRA.IP2, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                        Else
                                            If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                                                ' Same handling as FIRSTIP, but the string goes to
                                                ' StopIP.
                                                IPRA.StopIP = CStr(Value("value"))
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        End If
                                    Case Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
                                        ' The Return adds nothing here, since no code follows the
                                        ' Select.
                                        Return
                                End Select
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "IP range not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        ' A fifth segment that is neither empty nor numeric gets Bad_Number, not
                        ' Bad_Path.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If

            Case Else
                ' Any unrecognized segment in Path(3) gets Bad_Path, and CMD_Level remains 3 for
                ' the caller.
                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
        End Select
    End Sub
End Module
End Namespace
