' Serves cashier API requests that read or change single fields of a tariff, addressed by a dotted
' path whose fourth segment (and for speed limits the fifth) picks the field. Each handler follows
' one pattern: a request with no Value returns the current field, while a request with a Value
' must pass a permission check, a numeric check and, for the two period fields, a range check
' before the field is overwritten. A successful change first answers "OK", then writes an
' action-log entry, then assigns the new value. A path that matches no handler, or runs deeper
' than the handled segment, ends in a Bad_Path "Unknown path!" error.
Imports ZentaLia.Settings
Imports ZentaLia.Core_Base
Imports ZentaLia.Billing_Core
Imports ZentaLia.SNMP_Base
Imports ZentaLia.AdvPingClass
Imports ZentaLia.MySQLClass
Imports ZentaLia.ExternalBilling
Imports System.Net.Sockets
Imports System.Management
Imports System.IO
Imports Newtonsoft
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Namespace ZentaLia
Partial Module PHP_Core

    ''' <summary>
    ''' Handles Path(3) for the fee and tarification period fields. CMD_Level is ByRef, so the
    ''' caller sees it set to 3. Every answer echoes the path as the joined segments with trailing
    ''' dots trimmed: a list "A", "B", "" joins to "A.B." and is echoed as "A.B".
    ''' </summary>
    Friend Sub PHP_Tariff_TarifficationInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, ByVal Tariff As TarifInfo, ByVal SBG As ServiceBG, ByVal CIND As CashierInfo, ByVal client As TcpClient, ByVal Value As Dictionary(Of String, Object), ByVal PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, ByVal dict As Dictionary(Of String, Object))
        CMD_Level = 3 : Select Case Path(3).ToUpper
            Case "SUBSCRIPTIONFEE"

                ' The field is handled only when BasePathLevel - 1 does not exceed the current
                ' level. With BasePathLevel 4 the test is 3 <= 3 and the request is answered here.
                ' With 5 it is 4 <= 3, so the block is skipped and control drops to the Bad_Path
                ' error after the Select.
                If BasePathLevel - 1 <= CMD_Level Then
                    ' A Nothing Value marks a read, and reads need no permission; only changes are
                    ' checked.
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayCost, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    ElseIf CIND.CheckPermission(CashierPermission.ProcessTarifs) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    ElseIf IsNumeric(Value("value")) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                    Else
                        ' The "OK" answer goes out before the log entry and before the field is
                        ' assigned.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), Tariff.Name, "")
                        Tariff.DayCost = Value("value")
                    End If
                    Exit Sub
                End If


            Case "TARIFFICATIONPERIOD"

                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The period is returned through CInt, so the client gets its integer
                        ' form.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.DayOrMonthCost), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    ElseIf CIND.CheckPermission(CashierPermission.ProcessTarifs) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    ElseIf IsNumeric(Value("value")) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                    ElseIf (Value("value") >= 0 And Value("value") <= 4) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "Bad subscriptiption fee period!")
                    Else
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), Tariff.Name, "")
                        Tariff.DayOrMonthCost = Value("value")
                    End If
                    Exit Sub
                End If

            Case "TARIFFICATIONMONTHPERIOD"

                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.DayOrMonth2), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    ElseIf CIND.CheckPermission(CashierPermission.ProcessTarifs) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    ElseIf IsNumeric(Value("value")) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                    ElseIf (Value("value") >= 0 And Value("value") <= 1) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "Bad subscriptiption fee period!")
                    Else
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), Tariff.Name, "")
                        Tariff.DayOrMonth2 = Value("value")
                    End If
                    Exit Sub
                End If

            Case "FEEPERIOD"

                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' PeriodLen, like the subscription fee, takes any numeric value on change,
                        ' with no range check.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PeriodLen, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    ElseIf CIND.CheckPermission(CashierPermission.ProcessTarifs) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    ElseIf IsNumeric(Value("value")) = False Then
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                    Else
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), Tariff.Name, "")
                        Tariff.PeriodLen = Value("value")
                    End If
                    Exit Sub
                End If

            Case Else

        End Select
        ' Reached for unknown segments and for paths that run past a handled field, since every
        ' answered request leaves by Exit Sub.
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
    End Sub


    ''' <summary>
    ''' Only "SPEEDLIMITSINFO" is known at Path(3), and Path(4) then picks the input or output
    ''' limit. CMD_Level becomes 4 inside the nested Select, so the depth test below compares
    ''' against 4.
    ''' </summary>
    Friend Sub PHP_Tariff_BillingInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, ByVal Tariff As TarifInfo, ByVal SBG As ServiceBG, ByVal CIND As CashierInfo, ByVal client As TcpClient, ByVal Value As Dictionary(Of String, Object), ByVal PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, ByVal dict As Dictionary(Of String, Object))
        CMD_Level = 3 : Select Case Path(3).ToUpper
            Case "SPEEDLIMITSINFO"
                CMD_Level = 4 : Select Case Path(4).ToUpper
                    Case "INPUTSPEEDLIMIT"

                        ' With BasePathLevel 5 the test is 4 <= 4 and the limit is read or set;
                        ' with 6 it is 5 <= 4 and the request ends in Bad_Path.
                        If BasePathLevel - 1 <= CMD_Level Then
                            If IsNothing(Value) Then
                                ' The input limit maps to TopRx and the output limit to TopTx;
                                ' changes take any numeric value, with no range check.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TopRx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            ElseIf CIND.CheckPermission(CashierPermission.ProcessTarifs) = False Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                            ElseIf IsNumeric(Value("value")) = False Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                            Else
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), Tariff.Name, "")
                                Tariff.TopRx = Value("value")
                            End If
                            Exit Sub
                        End If

                    Case "OUTPUTSPEEDLIMIT"

                        If BasePathLevel - 1 <= CMD_Level Then
                            If IsNothing(Value) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TopTx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            ElseIf CIND.CheckPermission(CashierPermission.ProcessTarifs) = False Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                            ElseIf IsNumeric(Value("value")) = False Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                            Else
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(Core_Base.InitiatorAction.TariffEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, Value("value"), Tariff.Name, "")
                                Tariff.TopTx = Value("value")
                            End If
                            Exit Sub
                        End If


                End Select
        End Select
        ' Reached when Path(3) is not "SPEEDLIMITSINFO", when Path(4) names no limit, or when the
        ' path runs deeper than the limit.
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
    End Sub


End Module
End Namespace
