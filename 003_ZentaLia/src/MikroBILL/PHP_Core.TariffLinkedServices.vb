' Answers a PHP terminal's reads and edits of one tariff's linked services: the links to a
' promised-payment, reservation, turbo and temporary-access object, plus four on/off flags. The
' segment at Path(3) picks the property. A Nothing Value means a read, and the current value is
' sent back. Any other Value is an edit: it is checked for cashier permission and a valid input,
' answered with "OK", written to the action log and only then stored on the tariff. Every reply
' and error goes through the given ServiceBG to the calling terminal, labelled with the dotted
' request path.
Imports System.Net.Sockets
Imports MikroBILL.Settings
Imports MikroBILL.Console
Imports MikroBILL.Core_Base
Imports MikroBILL.SyncBase_Core
Imports MikroBILL.ServiceBG
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module PHP_Core
    ''' <summary>
    ''' Path must hold at least four segments, because index 3 is read at once. Tariff is changed in
    ''' place, so edits apply to the object the caller passed in.
    ''' </summary>
    Friend Sub PHP_Tariff_LinkedServicesInfo(ByRef Path As Generic.List(Of String), ByRef CMD_Level As Integer, Tariff As TarifInfo, SBG As ServiceBG, CIND As CashierInfo, client As TcpClient, Value As Generic.Dictionary(Of String, Object), PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Generic.Dictionary(Of String, Object))
        ' CMD_Level is ByRef, so the caller also sees the depth of 3 at which this level decides
        ' the request.
        CMD_Level = 3
        ' ToUpper makes the match case-insensitive, so "turbo" and "Turbo" both reach the TURBO
        ' branch.
        Select Case Path(3).ToUpper
            Case "PROMISEDPAYMENT"
                ' Extra segments past this level are rejected. With BasePathLevel 4, 3 > 3 is
                ' false and the request goes on. With BasePathLevel 5, 4 > 3 sends it to BADPATH.
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                ' A request with no payload is treated as a read of the current link.
                If IsNothing(Value) Then
                    Dim PM = FindIndexCore.FindDelayedPayFromGUID(Tariff.LinkedDelayedPay)
                    ' The reply carries the linked object's GUID. If the stored link no longer
                    ' resolves to an object, it carries -1, so the terminal never gets a stale
                    ' GUID.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(Not IsNothing(PM), PM.GUID, -1), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL3:
                    ' Edits need the ProcessTarifs permission. Without it, the error names the
                    ' cashier's login and nothing is changed.
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' The payload is looked up under its "value" key. That key must be
                        ' present, because the Dictionary indexer throws when it is missing.
                        If IsNumeric(Value("value")) Then
                            ' The new GUID must point to an existing promised-payment object
                            ' before the tariff is re-linked.
                            Dim DP = FindIndexCore.FindDelayedPayFromGUID(Value("value"))
                            If Not IsNothing(DP) Then
                                ' The "OK" is sent before the log entry and the assignment, so the
                                ' terminal is answered even though the tariff is changed
                                ' afterwards.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                ' The log records the cashier, the tariff, the new GUID and the
                                ' linked object's name, which gives a readable trail of the edit.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), DP.Name, "")
                                ' The link is stored as the raw payload value that passed the
                                ' IsNumeric check, not as the GUID read from the object found.
                                Tariff.LinkedDelayedPay = Value("value")
                            Else
                                ' A numeric GUID that matches no object gives Not_found, and the
                                ' tariff's link is left untouched.
                                SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Object not found!")
                            End If
                        Else
                            ' Non-numeric input is answered with Bad_Number and an empty message.
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Same read/edit flow as PROMISEDPAYMENT, but resolved against reservation objects and
            ' stored in LinkedReservation.
            Case "RESERVATION"
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                If IsNothing(Value) Then
                    Dim PM = FindIndexCore.FindReservationFromGUID(Tariff.LinkedReservation)
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(Not IsNothing(PM), PM.GUID, -1), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL4:
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If IsNumeric(Value("value")) Then
                            ' The reservation lookup decides whether the GUID is accepted, so an
                            ' unknown reservation GUID ends in Not_found.
                            Dim DP = FindIndexCore.FindReservationFromGUID(Value("value"))
                            If Not IsNothing(DP) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), DP.Name, "")
                                Tariff.LinkedReservation = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Object not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Same flow again for the turbo link, using FindTurboFromGUID both to read and to
            ' validate.
            Case "TURBO"
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                If IsNothing(Value) Then
                    Dim PM = FindIndexCore.FindTurboFromGUID(Tariff.LinkedTurbo)
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(Not IsNothing(PM), PM.GUID, -1), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL5:
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If IsNumeric(Value("value")) Then
                            Dim DP = FindIndexCore.FindTurboFromGUID(Value("value"))
                            If Not IsNothing(DP) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), DP.Name, "")
                                Tariff.LinkedTurbo = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Object not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' The temporary-access link is kept in LinkedFriendlyAccess and resolved through the
            ' general service index rather than a dedicated finder.
            Case "TEMPORARYACCESS"
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                If IsNothing(Value) Then
                    ' If the stored GUID is not found in the service index, the reply carries -1.
                    Dim PM = FindIndexCore.FindServiceIndexFromGUID(Tariff.LinkedFriendlyAccess)
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(If(Not IsNothing(PM), PM.GUID, -1), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL6:
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If IsNumeric(Value("value")) Then
                            Dim DP = FindIndexCore.FindServiceIndexFromGUID(Value("value"))
                            If Not IsNothing(DP) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray().MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), DP.Name, "")
                                Tariff.LinkedFriendlyAccess = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Object not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' The flag branches reply with the stored Boolean on a read. On an edit they need no
            ' object lookup, only a Boolean payload.
            Case "PROMISEDPAYMENTENABLED"
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DelayedFeeEnabled, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL7:
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' Input is accepted only when IsBoolean approves it, so a numeric or text
                        ' value is rejected before the tariff is touched.
                        If JsonConversionExtensions.IsBoolean(Value("value")) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                            ' Flag edits log the new value with an empty name, because no linked
                            ' object is involved.
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), "", "")
                            Tariff.DelayedFeeEnabled = Value("value")
                        Else
                            ' A non-Boolean input is reported with the Bad_Number state, the same
                            ' code the GUID branches use for non-numeric input.
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Reads or sets ReservingEnabled, with the same permission and Boolean checks as
            ' PROMISEDPAYMENTENABLED.
            Case "RESERVINGENABLED"
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.ReservingEnabled, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL8:
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If JsonConversionExtensions.IsBoolean(Value("value")) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), "", "")
                            Tariff.ReservingEnabled = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Reads or sets TurboEnabled. A failed permission check returns the Permissoins state
            ' with the cashier's login.
            Case "TURBOENABLED"
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TurboEnabled, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL9:
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If JsonConversionExtensions.IsBoolean(Value("value")) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), "", "")
                            Tariff.TurboEnabled = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Reads or sets UseFriendlyAccess, the flag paired with the TEMPORARYACCESS link
            ' above.
            Case "USETEMPORARYACCESS"
                If BasePathLevel - 1 > CMD_Level Then GoTo BADPATH
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.UseFriendlyAccess, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                Else
EDITLABEL10:
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        If JsonConversionExtensions.IsBoolean(Value("value")) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), "", "")
                            Tariff.UseFriendlyAccess = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Any unknown segment lands here. So does every branch that jumps to BADPATH because
            ' the path goes deeper than this level.
            Case Else
BADPATH:
                ' Bad_Path is sent with the full dotted path, so the terminal can see which
                ' request was refused.
                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
        End Select
    End Sub
End Module
End Namespace
