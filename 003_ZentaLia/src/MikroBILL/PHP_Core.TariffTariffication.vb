' Answers cashier API requests from a connected PHP terminal that read or change the billing
' settings of one tariff object, choosing the setting by the fourth segment of a dotted command
' path. One Select Case routes each setting name to a branch with two paths. When no value
' dictionary is supplied, the branch returns the current property value. When one is supplied, it
' checks the cashier's ProcessTarifs permission, validates the incoming value, replies OK, writes
' a TariffEdit action log entry and assigns the property on the passed tariff. All replies and
' errors go back through the ServiceBG object to the same terminal, tagged with the request path,
' and paths that are too deep or name no known setting end at one shared Unknown path error.
Imports System.Net.Sockets
Imports MikroBILL.Settings
Imports MikroBILL.ServiceBG
Imports MikroBILL.Extensions

Namespace ZentaLia
Partial Module PHP_Core
#Region "PHP Tariff"
    ''' <summary>
    ''' Path, CMD_Level and BasePathLevel are passed ByRef, so the caller sees CMD_Level set to 3
    ''' after the call. Tariff is the object read or edited in place. CIND supplies the permission
    ''' check, the GUID written to the action log and the login echoed in permission errors. A
    ''' Nothing Value marks a read. Otherwise the dictionary must contain the key "value", because
    ''' the Dictionary indexer throws KeyNotFoundException for a missing key.
    ''' </summary>
    Friend Sub PHP_Tariff_TarifficationInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Tariff As TarifInfo, SBG As ServiceBG, CIND As CashierInfo, client As TcpClient, Value As Dictionary(Of String, Object), PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        ' The level is set before any branch runs because every case compares BasePathLevel
        ' against it, and 3 matches the Path(3) index that holds the setting name on the next
        ' line.
        CMD_Level = 3 ' minimal path level of this command
        ' Path needs at least four entries, or Path(3) throws ArgumentOutOfRangeException before
        ' any reply is sent. ToUpper makes matching case-insensitive, so "credit", "Credit" and
        ' "CREDIT" all reach the CREDIT branch.
        Select Case Path(3).ToUpper
            Case "NOPAYATLASTDAYS"
                'Не списувати з позабалансу коли закінчуються гроші в позабалансі, та час прийшов на списання
                If BasePathLevel - 1 <= CMD_Level Then
                    ' A missing Value dictionary turns the request into a read: the current
                    ' property value is sent back with GoodAction, and nothing is logged or
                    ' checked for permission.
                    If IsNothing(Value) Then
                        ' The path echoed in every reply is built by MyJoin with a dot separator,
                        ' after which TrimEnd removes any dots left at the end of the result; the
                        ' third argument to SendToPHP is False in every call in this method.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.NoPayAtTheEnd, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        ' Writes, unlike reads, require the ProcessTarifs permission; without it
                        ' the terminal gets a Permissoins error carrying the cashier's login, and
                        ' the tariff is not touched.
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            ' NoPayAtTheEnd is gated by IsNumeric rather than the
                            ' CStr-plus-IsBoolean check used by most on/off flags, so numeric
                            ' input such as 0 or 1 passes here and is then converted to the
                            ' property's type by the assignment.
                            If IsNumeric(Value("value")) Then
                                ' The OK reply goes out first, then the log entry is written, then
                                ' the property is assigned; every write branch in this method
                                ' keeps this same order.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                ' The log entry records who changed which tariff: the cashier GUID
                                ' and the tariff GUID, with zero and empty strings in the
                                ' remaining arguments, so none of the arguments carries the
                                ' setting name or the old or new value.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                ' Value("value") is typed Object, so conversion to the property's
                                ' type happens late-bound at run time on this assignment.
                                Tariff.NoPayAtTheEnd = Value("value")
                            Else
                                ' A value that fails validation is answered with Bad_Number and an
                                ' empty message, and the tariff keeps its previous value.
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    ' Visual Basic cases do not fall through, so Exit Select ends the handled
                    ' request here without reaching the UnknowPath label in Case Else.
                    Exit Select
                Else
                    ' GoTo jumps into the Case Else block so that a path deeper than the command
                    ' allows gets exactly the same Bad_Path reply as an unrecognised setting name.
                    GoTo UnknowPath
                End If
            ' AFTERLEAVETARIFFRECALCULATEBALANCE reads and writes AfterChangeTarifUseRecalculate;
            ' the path keyword and the property name differ, so look up the property name when
            ' tracing where the flag is used.
            Case "AFTERLEAVETARIFFRECALCULATEBALANCE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.AfterChangeTarifUseRecalculate, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            ' Boolean settings are validated by converting the value to a string
                            ' with CStr and passing it to IsBoolean; a failure still reports
                            ' Bad_Number, the same state the numeric branches use.
                            If IsBoolean(CStr(Value("value"))) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.AfterChangeTarifUseRecalculate = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' BLOCKIFNOMONEYTOFEE is backed by BlockIfNoMoneyToPay and uses the same
            ' CStr-plus-IsBoolean gate as the flag above.
            Case "BLOCKIFNOMONEYTOFEE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.BlockIfNoMoneyToPay, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsBoolean(CStr(Value("value"))) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.BlockIfNoMoneyToPay = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' CREDIT is one of three settings, together with INPUTTRAFFICCOST and
            ' OUTPUTTRAFFICCOST, whose write converts explicitly with CSng; the other branches
            ' assign the Object value directly.
            Case "CREDIT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.Credit, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                ' CSng turns the validated value into a Single. For example, a
                                ' posted 12.5 is stored as the Single 12.5. Single keeps roughly
                                ' seven significant digits, so larger or finer amounts may be
                                ' rounded on storage.
                                Tariff.Credit = CSng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' CREDITSPEED reads and writes CreditSpeedProz with only the numeric gate, so any
            ' value IsNumeric accepts, negative numbers included, is assigned.
            Case "CREDITSPEED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.CreditSpeedProz, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.CreditSpeedProz = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' CREDITSPEEDTYPE is checked only with IsNumeric. Unlike the two period settings
            ' further down, no allowed range is enforced. The read returns the property as is,
            ' without CInt.
            Case "CREDITSPEEDTYPE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.CreditSpeedType, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.CreditSpeedType = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' FEETIME writes skip value validation entirely. Once the permission check passes, the
            ' client is told OK and whatever Value("value") holds is assigned to FeeTime, with
            ' conversion left to the property's type.
            Case "FEETIME"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.FeeTime, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                            Tariff.FeeTime = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' GRACEPERIOD is served by the FeeAfterNpays property for both the read and the write,
            ' and accepts any numeric value.
            Case "GRACEPERIOD"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.FeeAfterNpays, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.FeeAfterNpays = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' AFTERBLOCKMONTHPAYMENTNEEDED is a flag whose property has the same name and which
            ' passes through the boolean gate.
            Case "AFTERBLOCKMONTHPAYMENTNEEDED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.AfterBlockMonthPaymentNeeded, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsBoolean(CStr(Value("value"))) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.AfterBlockMonthPaymentNeeded = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' FREETRAFFIC takes any numeric value; no lower bound is applied, so zero and negative
            ' numbers are stored as given.
            Case "FREETRAFFIC"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.FreeTraffic, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.FreeTraffic = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' FULLFEEATFIRSTMONTH is backed by AlwaysFullPay, not by a property of the same name,
            ' and is validated as a boolean.
            Case "FULLFEEATFIRSTMONTH"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.AlwaysFullPay, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsBoolean(CStr(Value("value"))) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.AlwaysFullPay = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' INPUTTRAFFICCOST writes TrafficCost, and OUTPUTTRAFFICCOST below writes
            ' TrafficCostOut; each converts through CSng after the numeric gate.
            Case "INPUTTRAFFICCOST"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TrafficCost, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.TrafficCost = CSng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' The output cost reads TrafficCostOut as is and, like the input cost, rejects
            ' non-numeric input with Bad_Number before anything is logged.
            Case "OUTPUTTRAFFICCOST"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TrafficCostOut, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.TrafficCostOut = CSng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' MINTRAFFICFORSUBSCRIPTIONFEE is stored in MinTrafficSize; any value IsNumeric
            ' accepts is assigned without a range check.
            Case "MINTRAFFICFORSUBSCRIPTIONFEE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MinTrafficSize, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.MinTrafficSize = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' PARTIALFEETYPE returns PartPayType through CInt, so the terminal receives its
            ' integer form. The same CInt-on-read pattern is used for PAYMENTTYPE,
            ' TARIFFICATIONPERIOD, TARIFFICATIONMONTHPERIOD and USETARIFFFEETIME.
            Case "PARTIALFEETYPE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.PartPayType), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                ' The write assigns the raw numeric value back without CInt or a
                                ' range check, so any number IsNumeric accepts reaches
                                ' PartPayType.
                                Tariff.PartPayType = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' PARTPAYAFTERDAYS maps directly to PartPayAfterDays with only the numeric gate.
            Case "PARTPAYAFTERDAYS"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PartPayAfterDays, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PartPayAfterDays = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' PARTIALFEE is the flag PartPay, validated as a boolean, while its companion
            ' PARTIALFEETYPE above is numeric.
            Case "PARTIALFEE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PartPay, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsBoolean(CStr(Value("value"))) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PartPay = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' PAYIFACTIVE and PAYIFSTOPED are boolean flags. PAYIFSTOPEDDAYS further down is their
            ' numeric counterpart.
            Case "PAYIFACTIVE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PayIfActive, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsBoolean(CStr(Value("value"))) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PayIfActive = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            Case "PAYIFSTOPED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PayIfStoped, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsBoolean(CStr(Value("value"))) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PayIfStoped = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' The backing property is spelled PayIfstopedDays with a lower-case s, while the path
            ' keyword is matched upper-cased like every other.
            Case "PAYIFSTOPEDDAYS"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PayIfstopedDays, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PayIfstopedDays = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' PAYMENTTYPE is backed by PayTime. Like the other CInt-read settings, it is written
            ' from the raw numeric value without a range check.
            Case "PAYMENTTYPE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.PayTime), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PayTime = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' SPEEDWHENBLOCKED reads and writes AccessWhenBlockedSpeedPercent; any number
            ' IsNumeric accepts is stored.
            Case "SPEEDWHENBLOCKED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.AccessWhenBlockedSpeedPercent, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.AccessWhenBlockedSpeedPercent = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' SPEEDWHENBLOCKEDTYPE, like CREDITSPEEDTYPE, is returned without CInt, so the reply
            ' carries AccessWhenBlockedType in its own type.
            Case "SPEEDWHENBLOCKEDTYPE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.AccessWhenBlockedType, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.AccessWhenBlockedType = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' SUBSCRIPTIONFEE is stored in DayCost and accepts any numeric value.
            Case "SUBSCRIPTIONFEE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayCost, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.DayCost = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' PORTFEE reads and writes PortPay behind the numeric gate.
            Case "PORTFEE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PortPay, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PortPay = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' TARIFFFEEDAY is stored in TarifFeeDate with only the numeric gate, so no check ties
            ' the number to a particular range of days.
            Case "TARIFFFEEDAY"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TarifFeeDate, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.TarifFeeDate = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' TARIFFICATIONPERIOD reads DayOrMonthCost through CInt and is one of only two
            ' settings in this method that enforce a range on write.
            Case "TARIFFICATIONPERIOD"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.DayOrMonthCost), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                ' Only 0 through 4 inclusive are accepted: 2 passes both
                                ' comparisons and is stored, while 5 or -1 fails and triggers the
                                ' message below. VB's And does not short-circuit, so both
                                ' comparisons are evaluated late-bound on the Object value.
                                If Value("value") >= 0 And Value("value") <= 4 Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                    Tariff.DayOrMonthCost = Value("value")
                                Else
                                    ' An out-of-range number is reported as Bad_Number with an
                                    ' explanatory message, whereas a non-numeric value gets the
                                    ' same state with an empty message.
                                    SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "Bad subscriptiption fee period!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' TARIFFICATIONMONTHPERIOD is stored in DayOrMonth2 and allows only 0 or 1; for
            ' example, 1 is stored and 2 is rejected with the same message as the period check
            ' above.
            Case "TARIFFICATIONMONTHPERIOD"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.DayOrMonth2), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                If Value("value") >= 0 And Value("value") <= 1 Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                    Tariff.DayOrMonth2 = Value("value")
                                Else
                                    SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "Bad subscriptiption fee period!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' FEEPERIOD maps to PeriodLen; any numeric value is accepted, zero included.
            Case "FEEPERIOD"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.PeriodLen, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.PeriodLen = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' USETARIFFFEETIME is read from TarifFeeTime through CInt and written after the
            ' numeric gate.
            Case "USETARIFFFEETIME"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.TarifFeeTime), Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.TarifFeeTime = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' USEBLOCKTARIFF is validated with IsNumeric rather than IsBoolean, so it takes a
            ' number such as 0 or 1 and assigns it to UseBlockTariff; the read returns the
            ' property unconverted.
            Case "USEBLOCKTARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.UseBlockTariff, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                                Tariff.UseBlockTariff = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' SIMPLEQUEUEPARENT, like FEETIME, has no value check: a permitted write always
            ' answers OK and assigns Value("value") to SimpleQueueParent as given.
            Case "SIMPLEQUEUEPARENT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.SimpleQueueParent, Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID, 0, "", "", "")
                            Tariff.SimpleQueueParent = Value("value")
                        Else
                            SBG.SendPHPerror(PHPterminl, PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Select
                Else
                    GoTo UnknowPath
                End If
            ' Case Else and the UnknowPath label share one error reply. It is reached both for
            ' unrecognised setting names and, through GoTo, from any branch whose path is deeper
            ' than the command allows.
            Case Else
UnknowPath:
                ' Bad_Path replies carry the fixed message "Unknown path!" together with the
                ' echoed request path, and the tariff is never modified on this route.
                SBG.SendPHPerror(PHPterminl, PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
        End Select
    End Sub
#End Region

End Module
End Namespace
