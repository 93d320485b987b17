' Answers a PHP terminal's request about one client's status. The path segment at index 3 picks
' the property, and whether Value is Nothing picks a read or a write. Reads reply through
' SBG.MakePHPanswer and SBG.SendToPHP with the joined path and GoodAction. Write attempts on
' read-only properties, unknown segments and paths that are too deep reply through
' SBG.SendPHPerror. Only BLOCKED accepts a value, and both BLOCKED and DISCONNECTCLIENT check the
' cashier's EditClient permission first. Each branch sends exactly one reply to PHPterminl.
Imports System.IO
Imports System.Net.Sockets
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module PHP_Core

    ''' <summary>
    ''' CMD_Level is ByRef and set to 3, so the caller sees the level this handler consumes. Path
    ''' must hold at least four segments because Path(3) is indexed directly. Value, when present,
    ''' must contain the key "value" for the BLOCKED write.
    ''' </summary>
    Friend Sub PHP_Client_StatusInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Usr As User, SBG As ServiceBG, CIND As Settings.CashierInfo, client As TcpClient, Value As Dictionary(Of String, Object), PHPterminl As Settings.ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        CMD_Level = 3
        ' Rejects paths longer than this handler covers. With BasePathLevel 5, 5 - 1 = 4 > 3 and
        ' an error is sent. With BasePathLevel 4, 3 is not greater than 3 and the request
        ' proceeds.
        If BasePathLevel - 1 > CMD_Level Then
            ' Every reply echoes the path. Join puts dots between segments and TrimEnd drops the
            ' dots left by empty trailing segments, so {"a","b",""} becomes "a.b" instead of
            ' "a.b.".
            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
            Return
        End If
        ' The segment is upper-cased so matching ignores case; every Case label is written in
        ' upper case.
        Select Case Path(3).ToUpper
            Case "BALLANCINGINTERFACE"
                ' A Nothing Value means a read; any non-Nothing Value is a write attempt.
                If IsNothing(Value) Then
                    ' The name is upper-cased so it can be compared with InterfaceNameUP. An empty
                    ' name skips the search and falls through to the "Interface not set!" reply.
                    Dim intrfce As String = Usr.Billing.LanFromBallance.ToUpper
                    If intrfce.Length > 0 Then
                        ' Both loops run from the last element to the first and return on the
                        ' first match, so if the name appears more than once, the entry listed
                        ' latest wins. Connections that LinkedToTik3 rejects for this client are
                        ' skipped entirely.
                        For iT = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                            Dim BF As Settings.Connection = Core_Base.MyParams.ConnectParams(iT)
                            If Usr.Billing.LinkedToTik3(BF, False) = False Then Continue For
                            For iI = BF.InterfaceBallance.Count - 1 To 0 Step -1
                                Dim bi As InterfaceBallanceInfo = BF.InterfaceBallance(iI)
                                If bi.InterfaceNameUP = intrfce Then
                                    ' The reply carries the matched entry's GUID, not its name.
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(bi.GUID, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Return
                                End If
                            Next
                        Next
                    End If
                    ' Reached both when the name is empty and when no linked connection has a
                    ' matching interface. The state is -1 cast to PHP_State rather than a named
                    ' member.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("Interface not set!", Join(Path.ToArray, ".").TrimEnd("."), CType(-1, ServiceBG.PHP_State)), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "BLOCKED"
                If IsNothing(Value) Then
                    ' Blocked is reported as the inverse of Autorize.Enabled.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Not Usr.Autorize.Enabled, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    ' Only numeric values are accepted. CBool turns 0 into False, which re-enables
                    ' the client, and any nonzero number such as 1 into True, which blocks it.
                    If IsNumeric(Value("value")) Then
                        If CIND.CheckPermission(Core_Base.CashierPermission.EditClient) = True Then
                            ' The OK reply is sent before Enabled changes and before the log entry
                            ' is written.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Usr.Autorize.Enabled = Not CBool(Value("value"))
                            ' The change is logged as ClientEdited with CashierAPI as the
                            ' initiator type, the cashier's GUID and the client's short GUID.
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.ClientEdited, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Return
                        Else
                            ' On a permission failure, the cashier's login is sent as the error
                            ' detail.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    Else
                        ' A value that IsNumeric rejects produces Bad_Number and leaves the client
                        ' unchanged.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                    End If
                End If
            Case "BLOCKREASON"
                If IsNothing(Value) Then
                    ' The block reason is sent as its integer code.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Usr.Billing.BlockReason), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "BLOCKLIMIT"
                If IsNothing(Value) Then
                    ' The credit is negated, so a MyCredit of 500 is reported as -500.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-Usr.Billing.MyCredit, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "CURRENTSPEEDIN"
                If IsNothing(Value) Then
                    ' Current measured speeds come from ActiveState, while the configured limits
                    ' under CURRENTSPEEDLIMIT come from Billing.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.CurRx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "CURRENTSPEEDOUT"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.CurTx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "CURRENTSPEEDLIMITIN"
                If IsNothing(Value) Then
                    ' The limit values are the SetRx and SetTx settings from Billing, not live
                    ' measurements.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.SetRx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "CURRENTSPEEDLIMITOUT"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.SetTx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "HOSTNAME"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.HostName, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISARCHIVED"
                If IsNothing(Value) Then
                    ' Reports whether the client's tariff is flagged as archived.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Tarif.Archive, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "RECOMENDEDPAY"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.RecomendedPay, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISCONNECTED"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Connected, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISPROMISEDPAYMENTALLOWED"
                If IsNothing(Value) Then
                    ' Reads element 2 of the array that GetTurboAndPromisePay returns for
                    ' arguments True, False, False and converts it with CBool.
                    ' ISRESERVATIONALLOWED reads element 12 of the same call, and each query makes
                    ' a fresh call.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CBool(Core_Base.GetTurboAndPromisePay(Usr, True, False, False)(2)), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISPROMISEDPAYMENT"
                If IsNothing(Value) Then
                    ' A promised payment counts as active only when DelayedFeeGUID is above 0, so
                    ' 0 or a negative value reads as False.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.DelayedFeeGUID > 0, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISREMOVED"
                If IsNothing(Value) Then
                    ' Date.MaxValue marks a client that is not removed, so any other RemovedDate
                    ' reports True.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.RemovedDate <> Date.MaxValue, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISRESERVING"
                If IsNothing(Value) Then
                    ' Reservation is reported as active only when ReservingParentGUID is above 0.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.ReservingParentGUID > 0, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISRESERVATIONALLOWED"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CBool(Core_Base.GetTurboAndPromisePay(Usr, True, False, False)(12)), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISTURBO"
                If IsNothing(Value) Then
                    ' Turbo counts as active only when TurboGUID is above 0.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.TurboGUID > 0, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "ISWEBAUTORIZED"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.WebAutorized, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "LASTACTIVETIME"
                If IsNothing(Value) Then
                    ' The value comes from LastActiveTime2.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.LastActiveTime2, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "TRAFFIC"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Traffic, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "TRAFFICOUT"
                If IsNothing(Value) Then
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.TrafficOut, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case "DISCONNECTCLIENT"
                ' The disconnect is triggered by a request without a value, and sending a value is
                ' rejected as read-only. The disconnect runs before OK is sent, with Cashier as
                ' the initiator type, whereas the BLOCKED log uses CashierAPI.
                If IsNothing(Value) Then
                    If CIND.CheckPermission(Core_Base.CashierPermission.EditClient) = True Then
                        Core_Base.UserDisconnect(Usr, Core_Base.InitiatorType.Cashier, CIND.GUID)
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                End If
            Case Else
                ' Any segment not listed above gets Bad_Path, the same reply used for paths that
                ' are too deep.
                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
        End Select
        Return
    End Sub

End Module
End Namespace
