' Serves one branch of a PHP terminal's tariff requests: Path(3) names a single change-condition
' setting of the tariff. A Nothing Value means the terminal is reading, and the current setting is
' sent back. A non-null Value carries a "value" entry to write. A write needs the ProcessTarifs
' permission and valid input, then sends "OK", writes an action log entry and only then assigns
' the field. Every handled case exits early, so reaching the end of the Select always produces a
' Bad_Path error.
Imports System.Text
Imports MikroBILL
Imports Newtonsoft.Json.Linq

Namespace ZentaLia
Partial Module PHP_Core
    ''' <summary>
    ''' Path(3) is indexed without a count check, so Path must hold at least four elements or the
    ''' List indexer throws before any reply goes out.
    ''' </summary>
    Friend Sub PHP_Tariff_ChangeTariffConditionsInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Tariff As Settings.TarifInfo, SBG As ServiceBG, CIND As Settings.CashierInfo,
                                       client As Net.Sockets.TcpClient, Value As Dictionary(Of String, Object), PHPterminl As Settings.ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))


        ' Passed ByRef, so the caller sees that this handler consumed the path up to index 3.
        CMD_Level = 3
        ' ToUpper makes the setting name match regardless of the letter case the terminal sent.
        Select Case Path(3).ToUpper

            Case "TARIFFSTOCHANGE" 'Список тарифов для автоматической смены
                ' Passes only while BasePathLevel is 4 or less; with 5 or more the case is skipped
                ' and control falls to the Bad_Path reply at the end.
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        Dim ja = New StringBuilder()
                        ja.Append("[")
                        ' Walks the list from last to first, so items come out in reverse, with a
                        ' comma after every item except index 0. For example, [A, B, C] becomes
                        ' "[C,B,A]" and an empty list gives "[]".
                        For i = Tariff.TarifsToChange.Count - 1 To 0 Step -1
                            ja.Append(Tariff.TarifsToChange(i).ToString & If(i > 0, ",", ""))
                        Next
                        ja.Append("]")
                        ' The reply echoes the request path joined with "." with any trailing dots
                        ' removed, the same form every reply and error in this method uses.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ja.ToString, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                        ja.Clear()
                        ja = Nothing
                    Else
                        ' This list cannot be written through this path, so any supplied Value is
                        ' refused without a permission check.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c))
                    End If
                    Exit Sub
                End If

            Case "RESETTRAFFICAFTERSETTARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.ResetTrafficAfterSetTarif, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                    Else
                        ' Permission is checked before the input, so a caller without
                        ' ProcessTarifs gets the permission error even for a malformed value.
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            ' The text must pass IsBoolean before CBool converts it, so an
                            ' unconvertible value is answered with Bad_Number instead of throwing.
                            If CStr(Value("value")).IsBoolean Then
                                ' "OK" is sent and the log written before the field is assigned,
                                ' so both happen ahead of the CBool conversion.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                                ' The log receives the raw text of the request rather than the
                                ' converted Boolean.
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")))
                                Tariff.ResetTrafficAfterSetTarif = CBool(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If

            ' The request name differs from the field it maps to, RefreshIP, so search by both
            ' when tracing this setting.
            Case "REFRESHIPAFTERSETTARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.RefreshIP, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                    Else
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            If CStr(Value("value")).IsBoolean Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")))
                                Tariff.RefreshIP = CBool(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If

            ' Maps to the GetoutAfterPeriod field and follows the same read, permission, validate,
            ' reply, log and assign order as the cases above.
            Case "CLIENTCANLEAVETARIFFWITHENDOFPAYPERIOD"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.GetoutAfterPeriod, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                    Else
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            If CStr(Value("value")).IsBoolean Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")))
                                Tariff.GetoutAfterPeriod = CBool(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If

            ' Maps to the integer field ChangeTarifTerms2, the only integer setting in this
            ' method.
            Case "CLIENTCANLEAVETARIFFTHROUGH"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.ChangeTarifTerms2, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                    Else
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            ' IsNumeric accepts fractions, which CInt then rounds to even, e.g.
                            ' "2.5" gives 2 and "3.5" gives 4. A number beyond Integer range
                            ' is refused before "OK" and the log entry go out.
                            If IsNumeric(Value("value")) AndAlso Math.Round(CDbl(Value("value"))) >= Integer.MinValue AndAlso Math.Round(CDbl(Value("value"))) <= Integer.MaxValue Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")))
                                Tariff.ChangeTarifTerms2 = CInt(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If

            ' Maps to ChangeTarifCost, which is stored as Single.
            Case "CHANGETARIFFCOST"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.ChangeTarifCost, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                    Else
                        If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then
                            ' Any text IsNumeric accepts is kept with its fraction by CSng, unlike
                            ' the rounding applied to ChangeTarifTerms2. Precision is limited to
                            ' about seven significant digits.
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction))
                                Core_Base.WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, CStr(Value("value")))
                                Tariff.ChangeTarifCost = CSng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If

        End Select
        ' Reached for an unrecognised setting name, and also for a known name whose level check
        ' failed.
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."c), "Unknown path!")
    End Sub

End Module
End Namespace
