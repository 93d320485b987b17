' Serves the tariff-billing branch of the PHP terminal API. Each request path is walked from index
' 3 to pick one tariff setting. A Nothing Value means a read; otherwise Value's "value" entry is
' written after a format check and the cashier's ProcessTarifs permission check. Every reply, good
' or error, goes back through SBG keyed by the dotted request path. Speed and cost intervals are
' "||"-separated text records in TimeBilling and TimeBilling2; they are listed, parsed, edited and
' re-serialized in place, and adding one also trims overlapping records and rebuilds the 7-by-24
' tables through TimeBill. CMD_Level records how deep the path has been consumed and, compared
' with BasePathLevel, rejects longer paths.
Imports TikSharp.Address.List
Imports System.Text
Imports System.Web
Imports TikSharp.Ip.Traffic.Flow
Imports MikrotikAPI
Imports CP1251Support
Imports System.IO
Imports System.Runtime.InteropServices

Namespace ZentaLia
Partial Module PHP_Core

    ''' <summary>
    ''' Path holds the request segments and is upper-cased at each comparison, so matching ignores
    ''' case. Value is Nothing for a read; for a write it must contain a "value" key, because
    ''' Value("value") is indexed directly and a Dictionary indexer throws on a missing key. dict is
    ''' used only by the two add-interval commands, through CheckPHPkeys. CMD_Level is ByRef, so the
    ''' depth set here is visible to the caller after return.
    ''' </summary>
    Friend Sub PHP_Tariff_BillingInfo(ByRef Path As List(Of String),
                                      ByRef CMD_Level As Integer,
                                      ByVal Tariff As Settings.TarifInfo,
                                      ByVal SBG As ServiceBG,
                                      ByVal CIND As Settings.CashierInfo,
                                      ByVal client As Net.Sockets.TcpClient,
                                      ByVal Value As Dictionary(Of String, Object),
                                      ByVal PHPterminl As Settings.ConnectedPHPTerminalInfo,
                                      ByRef BasePathLevel As Integer,
                                      ByVal dict As Dictionary(Of String, Object))


        ' Segment 3 names the command under the tariff. Commands that end at this depth keep
        ' CMD_Level 3, so their BasePathLevel - 1 > CMD_Level test refuses any BasePathLevel above
        ' 4.
        CMD_Level = 3


        ' Path(3) is indexed without a count check, so the caller must supply at least four
        ' entries. Deeper branches index Path(4), Path(5) and Path(6) the same way.
        Select Case Path(3).ToUpper
            Case "DAYLIMITSINFO"
                ' Day-limit names sit one segment deeper. None of these setters compares
                ' BasePathLevel, so extra trailing segments after a day-limit name are not refused
                ' here.
                CMD_Level = 4


                ' Every day-limit case follows one pattern. A read answers the current
                ' DayTrafLimits field. A write checks the value's format, then the ProcessTarifs
                ' permission, and only then assigns and answers "OK". Because the format check
                ' runs first, a malformed value from a cashier without the permission gets
                ' Bad_Number rather than Permissoins.
                Select Case Path(4).ToUpper
                    Case "STEPPRIORITY"

                        ' In a single-line If, every statement after the colon belongs to the Then
                        ' part. So the answer and Exit Sub both run only when Value is Nothing,
                        ' and a read never reaches the write checks below.
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.StepPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        ' IsNumeric accepts text such as "5" or "2.5". The assignment then relies
                        ' on implicit conversion of the Object to the property's type, and no
                        ' range is checked at this point.
                        If IsNumeric(Value("value")) Then
                            ' Permission is checked on each write separately, never on reads. The
                            ' refusal reply also carries CIND.CashierLogin.
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.StepPriority = Value("value")
                                ' "OK" with GoodAction is the write acknowledgment used throughout
                                ' this method. No action-log entry is written for day-limit
                                ' changes, unlike the tariff-level setters under SPEEDLIMITSINFO
                                ' and below.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            ' Bad_Number is the format error for every field kind in this method,
                            ' including the boolean checks further down.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "STEPOUTPUTSPEED"
                        ' StepTx is answered under the OUTPUT name and StepRx under the INPUT
                        ' name. The same Tx-for-output, Rx-for-input pairing holds for every Tx/Rx
                        ' field in this method.
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.StepTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.StepTx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "STEPINPUTSPEED"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.StepRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.StepRx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    ' MINPRIORITY, MINOUTPUTLIMIT and MININPUTLIMIT map to the MinSteped* members,
                    ' not to members named after the path segment. Renaming a segment does not
                    ' rename the property it reaches.
                    Case "MINPRIORITY"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.MinStepedPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.MinStepedPriority = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If


                    Case "MINOUTPUTLIMIT"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.MinStepedTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.MinStepedTx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "MININPUTLIMIT"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.MinStepedRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.MinStepedRx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    ' Same read, check and write pattern as the fields above. The number is stored
                    ' as received, with no unit conversion in this method.
                    Case "MAXDAYTRAFFIC"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.MaxDayTraffic, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.MaxDayTraffic = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    ' Boolean fields are validated through the IsBoolean extension on the value's
                    ' string form. Once it passes, the Object is converted to the property's type
                    ' on assignment. A failed check still reports Bad_Number.
                    Case "BLOCKONZERO"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DayTrafLimits.BlockOnZero, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CStr(Value("value")).IsBoolean Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.DayTrafLimits.BlockOnZero = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If


                    ' Any other name under DAYLIMITSINFO jumps to the shared badcmd label in the
                    ' outer Case Else. It therefore gets the same Bad_Path reply as an unknown
                    ' top-level command.
                    Case Else

                        GoTo badcmd
                End Select
            ' Month limits mirror the day-limit block field for field, working on MonthTrafLimits.
            ' MAXMONTHTRAFFIC replaces MAXDAYTRAFFIC, and there is one extra boolean,
            ' RESETTRAFFICON1STDAYINMONTH.
            Case "MONTHLIMITSINFO"

                CMD_Level = 4

                Select Case Path(4).ToUpper
                    Case "STEPPRIORITY"

                        ' As with day limits, reads answer without any permission check; only
                        ' writes require ProcessTarifs.
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.StepPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.StepPriority = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "STEPOUTPUTSPEED"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.StepTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.StepTx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "STEPINPUTSPEED"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.StepRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.StepRx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    ' A boolean checked with IsBoolean. Only the flag is stored here; nothing in
                    ' this method resets any counter.
                    Case "RESETTRAFFICON1STDAYINMONTH"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.ResetTrafficOn1stDayInMonth, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CStr(Value("value")).IsBoolean Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.ResetTrafficOn1stDayInMonth = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "MINPRIORITY"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.MinStepedPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.MinStepedPriority = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "MINOUTPUTLIMIT"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.MinStepedTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.MinStepedTx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "MININPUTLIMIT"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.MinStepedRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.MinStepedRx = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    ' Numeric, stored as received into MonthTrafLimits.MaxMonthTraffic, with no
                    ' permission needed to read it.
                    Case "MAXMONTHTRAFFIC"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.MaxMonthTraffic, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.MaxMonthTraffic = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    Case "BLOCKONZERO"
                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.MonthTrafLimits.BlockOnZero, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CStr(Value("value")).IsBoolean Then
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                Tariff.MonthTrafLimits.BlockOnZero = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    ' Unknown month-limit names share the badcmd reply.
                    Case Else

                        GoTo badcmd
                End Select
            ' This branch holds two kinds of child. SPEEDANDTIMEINTERVALS descends into individual
            ' interval records. Every other name is a single tariff-level speed setting that
            ' checks BasePathLevel against CMD_Level 4 and writes an action-log entry on success.
            Case "SPEEDLIMITSINFO"
                '/api/v2/tarifs/<guid>/speedlimitsinfo/<Cmd>/[value]
                CMD_Level = 4
                Select Case Path(4).ToUpper
                    ' Path(5) selects the mode. An empty segment lists the interval IDs, a numeric
                    ' one addresses a single interval by ID, and anything else gets Bad_Number.
                    Case "SPEEDANDTIMEINTERVALS"


                        CMD_Level = 5
                        ' Path(5) must exist as an entry. It is an empty string, not a missing
                        ' entry, that selects the listing.
                        If Path(5).Length = 0 Then

                            ' With CMD_Level 5, any BasePathLevel above 6 is refused before the
                            ' list is built.
                            If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                            ' GET list of TimeBill ID
                            Dim SB = New StringBuilder
                            ' The reply is an array of bare numbers, built by hand as text.
                            SB.Append("[")
                            ' Records are walked from last to first, so IDs come out in reverse
                            ' storage order. With IDs 111, 222 and 333 at indices 0, 1 and 2, the
                            ' reply is [333,222,111]. The comma is left off only for index 0,
                            ' which is the last one appended.
                            For i = Tariff.TimeBilling.TimeBillingData.Count - 1 To 0 Step -1
                                Dim t = Split(Tariff.TimeBilling.TimeBillingData(i), "||")

                                ' A record is counted only if splitting on "||" gives at least
                                ' eight fields, the layout the add command writes. Field 5 is the
                                ' interval ID and goes through CLng, so a non-numeric field 5 in a
                                ' counted record throws here.
                                If t.Length > 7 Then
                                    Dim GUID = CLng(t(5))
                                    SB.Append(CStr(GUID) & If(i > 0, ",", ""))
                                End If
                            Next
                            SB.Append("]")

                            ' The whole array text is sent as one answer value.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(SB.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                            SB.Clear()
                            SB = Nothing

                        ElseIf IsNumeric(Path(5)) Then
                            ' CLng also accepts fractional text and rounds it, so "12.6" looks for
                            ' ID 13.
                            Dim ID = CLng(Path(5))

                            ' seek timebilling interval by identificator
                            For i = Tariff.TimeBilling.TimeBillingData.Count - 1 To 0 Step -1
                                ' ParseTimeSpan turns the stored text into an object whose GUID,
                                ' hours, Tx/Rx, Correction, Day, Access and Comment members are
                                ' used below. A Nothing result is skipped, so such a record can
                                ' never be matched by ID.
                                Dim Tx = Tariff.TimeBilling.TimeBillingData(i).ParseTimeSpan()
                                If Not IsNothing(Tx) Then
                                    Dim GUID = Tx.GUID
                                    ' The first match from the end wins. If two records share an
                                    ' ID, only the one at the higher index can be reached by this
                                    ' path.
                                    If GUID = ID Then

                                        ' The field name sits at Path(6), so the depth becomes 6
                                        ' only once a record has been found. The BasePathLevel
                                        ' test that follows refuses any value above 7.
                                        CMD_Level = 6

                                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                                        ' Flag_Changed is set only by a successful write. It
                                        ' decides whether the edited object is serialized back
                                        ' into TimeBillingData(i) after the Select.
                                        Dim Flag_Changed = False
                                        Select Case Path(6).ToUpper

                                            ' Comment writes have no format check. Any value,
                                            ' including an empty string, is stored once the
                                            ' permission passes.
                                            Case "COMMENT"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Comment, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                    Tx.Comment = Value("value")
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                    Flag_Changed = True
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)

                                                End If

                                            ' Only IsNumeric is applied. The hour is stored as
                                            ' given, and neighbouring records are not trimmed the
                                            ' way the add command trims them.
                                            Case "ENDHOUR"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.EndTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If IsNumeric(Value("value")) Then
                                                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                        Tx.EndTime = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        Flag_Changed = True
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                                End If


                                            ' INPUTSPEEDLIMIT writes TopRx and OUTPUTSPEEDLIMIT
                                            ' writes TopTx on the interval object. These are the
                                            ' same member names the tariff-level limits use
                                            ' further down, but they belong to this one record.
                                            Case "INPUTSPEEDLIMIT"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.TopRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If IsNumeric(Value("value")) Then
                                                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                        Tx.TopRx = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        Flag_Changed = True
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                                End If


                                            Case "OUTPUTSPEEDLIMIT"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.TopTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If IsNumeric(Value("value")) Then
                                                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                        Tx.TopTx = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        Flag_Changed = True
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                                End If

                                            ' PRIORITY is stored in the object's Correction
                                            ' member. In the cost intervals, the same member is
                                            ' reached through CORRECTION.
                                            Case "PRIORITY"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Correction, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If IsNumeric(Value("value")) Then
                                                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                        Tx.Correction = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        Flag_Changed = True
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                                End If

                                            Case "STARTHOUR"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.StartTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If IsNumeric(Value("value")) Then
                                                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                        Tx.StartTime = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        Flag_Changed = True
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                                End If

                                            ' A boolean checked with IsBoolean. The stored text is
                                            ' regenerated by CompactTimeSpan once the write
                                            ' succeeds.
                                            Case "ACCESS"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Access, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If CStr(Value("value")).IsBoolean Then
                                                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                        Tx.Access = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        Flag_Changed = True
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                                End If

                                            ' The day number is stored as given. TimeBill's
                                            ' tables, sized in the add command, run 0 to 6 on the
                                            ' day axis.
                                            Case "DAYOFWEEK"
                                                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Day, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                                If IsNumeric(Value("value")) Then
                                                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                        Tx.Day = Value("value")
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                        Flag_Changed = True
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                                End If

                                            ' REMOVE reads no Value, so a request without one
                                            ' still deletes the record once the permission passes.
                                            ' The array is copied into a List, index i is dropped,
                                            ' and a new array is stored. Flag_Changed stays False,
                                            ' which matters: after removal, index i points at the
                                            ' following record, and writing Tx back would
                                            ' overwrite that record.
                                            Case "REMOVE"
                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                    Dim lst = New List(Of String)
                                                    lst.AddRange(Tariff.TimeBilling.TimeBillingData)
                                                    lst.RemoveAt(i)
                                                    Tariff.TimeBilling.TimeBillingData = lst.ToArray
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                End If


                                            ' An unknown field name on a found interval also ends
                                            ' in the shared Bad_Path reply.
                                            Case Else

                                                GoTo badcmd
                                        End Select

                                        ' CompactTimeSpan serializes the edited object back to
                                        ' record text. An empty result leaves the stored record as
                                        ' it was, so a failed serialization cannot blank the
                                        ' entry.
                                        If Flag_Changed Then
                                            Dim g = Tx.CompactTimeSpan
                                            If g.Length > 0 Then Tariff.TimeBilling.TimeBillingData(i) = g
                                        End If

                                        ' Exit Sub after a match keeps control from reaching the
                                        ' Not_found reply, whatever the field outcome was.
                                        Exit Sub

                                    End If
                                End If
                            Next

                            ' Reached only when the loop ends without an ID match, including when
                            ' TimeBillingData is empty.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Interval not found!")
                        Else
                            ' The interval segment was neither empty nor numeric.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                        End If

                    ' This case uses a full If/Else for the read instead of an Exit Sub line. It
                    ' validates with IsNumeric rather than IsBoolean, so "1" or "0" passes and is
                    ' converted to UseTimeBilling's type on assignment.
                    Case "USETIMEVARYINGSPEEDLIMITS"
                        ' CMD_Level is still 4 here, so any BasePathLevel above 5 is refused.
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.UseTimeBilling, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        Else
                            ' For tariff-level settings the permission check comes before the
                            ' format check, the reverse of the limit and interval fields. A
                            ' cashier without ProcessTarifs therefore gets Permissoins whatever
                            ' the value is.
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                If IsNumeric(Value("value")) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                    ' WriteActionLog records a TariffEdit by the cashier's GUID
                                    ' against the tariff's GUID. Here the answer is sent first,
                                    ' then the log entry is written, then the property is
                                    ' assigned.
                                    WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                    Tariff.UseTimeBilling = Value("value")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        End If
                    ' A boolean checked with IsBoolean. It switches between the
                    ' FakeTopTx/FakeTopRx pair and the normal limits on this tariff.
                    Case "USEFAKESPEEDLIMITS"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.UseFakeLimits, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If CStr(Value("value")).IsBoolean Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.UseFakeLimits = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' SQkind is set from any numeric text. Reads return the stored kind unchanged.
                    Case "SIMPLEQUEUEKIND"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.SQkind, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.SQkind = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' The tariff's own Priority, separate from the per-interval PRIORITY stored in
                    ' Correction.
                    Case "PRIORITY"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.Priority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.Priority = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' Tariff-level speed limits are converted explicitly with CLng, which rounds
                    ' halves to even: "1000.5" stores 1000 and "1001.5" stores 1002.
                    Case "OUTPUTSPEEDLIMIT"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TopTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.TopTx = CLng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' Input limit, paired with OUTPUTSPEEDLIMIT above; it uses the same CLng
                    ' conversion and the same log entry.
                    Case "INPUTSPEEDLIMIT"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.TopRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.TopRx = CLng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' The fake limits have their own fields, FakeTopTx and FakeTopRx, apart from
                    ' TopTx and TopRx. UseFakeLimits is switched separately under
                    ' USEFAKESPEEDLIMITS.
                    Case "OUTPUTFAKESPEEDLIMIT"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.FakeTopTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.FakeTopTx = CLng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' Input side of the fake-limit pair; the same checks and CLng conversion as
                    ' OUTPUTFAKESPEEDLIMIT.
                    Case "INPUTFAKESPEEDLIMIT"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.FakeTopRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.FakeTopRx = CLng(Value("value"))
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' BURSTLENGTH is stored in BurstTime through implicit conversion, with no CLng
                    ' rounding step.
                    Case "BURSTLENGTH"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.BurstTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.BurstTime = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    ' BURST is stored in BurstProz. Like BURSTLENGTH, it gets only an IsNumeric
                    ' check.
                    Case "BURST"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.BurstProz, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNumeric(Value("value")) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                                Tariff.BurstProz = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If


                    ' Adding an interval is write-only: Value is not read, and the fields come
                    ' from dict through CheckPHPkeys. Existing records that overlap the new hour
                    ' range are trimmed or dropped. The new record is then appended with a fresh
                    ' numeric ID, the 24-hour tables are rebuilt, and the reply carries the new
                    ' ID.
                    Case "ADDSPEEDANDTIMEINTERVAL"
                        If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                        ' The eight defaults give each slot its type: two integers for the start
                        ' and end hour, three doubles, a string, a boolean and an integer.
                        ' params(2) to params(5) become record fields 1 to 4, params(6) field 6
                        ' and params(7) field 7.
                        Dim params() As Object = {0, 0, 0.0#, 0.0#, 0.0#, "", True, 1}
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            ' When CheckPHPkeys rejects the request, no record is touched and
                            ' Invalid_data is returned.
                            If SBG.CheckPHPkeys(PHPterminl, 8, params, dict) Then
                                ' CInt rounds the hours to whole numbers. The range test below
                                ' treats hours as 0 to 23.
                                Dim s_time = CInt(params(0))
                                Dim e_time = CInt(params(1))

                                Dim ExistInterval = ""

                                ' The scan runs from the last record down. Removing record i never
                                ' shifts the indices still to be visited, since they are all below
                                ' i.
                                For i = Tariff.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                    Dim t = Split(Tariff.TimeBilling.TimeBillingData(i), "||")
                                    If t.Length > 1 Then
                                        ' The first "||" field holds "HH:MM  --  HH:MM", with two
                                        ' spaces on each side of the dashes. Only the hour before
                                        ' each colon is parsed, so minutes are ignored.
                                        t = Split(t(0), "  --  ")
                                        If t.Length > 1 Then
                                            Dim _StartHour = CInt(Split(t(0), ":")(0))
                                            Dim _EndHour = CInt(Split(t(1), ":")(0))
                                            Dim flag = False
                                            Dim ns = _StartHour
                                            Dim ne = _EndHour
                                            ' ns and ne start as the existing hours and are pushed
                                            ' out of the new range. A start strictly inside
                                            ' (s_time, e_time) moves to e_time + 1, and an end
                                            ' strictly inside moves to s_time - 1. Example:
                                            ' existing 08:00 -- 18:00 against new 10 to 20 keeps
                                            ' start 8, moves the end to 9 and sets flag.
                                            If _StartHour > s_time And _StartHour < e_time Then ns = e_time + 1 : flag = True
                                            If _EndHour > s_time And _EndHour < e_time Then ne = s_time - 1 : flag = True

                                            ' A record is dropped when ns or ne leaves 0-23, when
                                            ' ns > ne, when s_time < ns and e_time > ne, or when
                                            ' s_time > e_time, which holds for every record and so
                                            ' drops them all. Example: existing 12:00 -- 14:00
                                            ' against 10 to 20 gives ns 21 and ne 9, so it is
                                            ' dropped. A record covering the whole new range, such
                                            ' as 00:00 -- 23:00, has neither end strictly inside
                                            ' and is kept unchanged.
                                            If ne < 0 Or ne > 23 Or ns > 23 Or ns < 0 Or s_time > e_time Or (s_time < ns And e_time > ne) Or ns > ne Then
                                                'bad time cross

                                                Dim rec = Tariff.TimeBilling.TimeBillingData

                                                ' rec still refers to the old array, because ReDim
                                                ' Preserve allocates a new array one element
                                                ' shorter. The loop below refills it from rec,
                                                ' skipping index i. With a single record the new
                                                ' upper bound is -1, which gives an empty array.
                                                ReDim Preserve Tariff.TimeBilling.TimeBillingData(Tariff.TimeBilling.TimeBillingData.Length - 2)
                                                ' ii is the write position in the shortened array
                                                ' and advances only for kept records.
                                                Dim ii = 0
                                                For o = 0 To rec.Length - 1
                                                    If Not i = o Then
                                                        Tariff.TimeBilling.TimeBillingData(ii) = rec(o)
                                                        ii += 1
                                                    End If
                                                Next
                                            Else
                                                ' Only trimmed records are rewritten. Hours are
                                                ' zero-padded to two digits with ":00", so 9 becomes
                                                ' "09:00" and 21 stays "21:00".
                                                If flag Then
                                                    Dim nsh = CStr(ns)
                                                    Dim neh = CStr(ne)
                                                    If nsh.Length = 1 Then nsh = "0" & nsh & ":00" Else nsh &= ":00"
                                                    If neh.Length = 1 Then neh = "0" & neh & ":00" Else neh &= ":00"
                                                    ' Replace swaps the old "start  --  end" text for
                                                    ' the new one inside the whole record string,
                                                    ' leaving the other "||" fields as they were.
                                                    Tariff.TimeBilling.TimeBillingData(i) = Tariff.TimeBilling.TimeBillingData(i).Replace(t(0) & "  --  " & t(1), nsh & "  --  " & neh)
                                                    Try
                                                        ExistInterval = t(5)
                                                    Catch ex As Exception
                                                        ErrorToLog(ex)
                                                    End Try
                                                End If
                                            End If

                                        End If
                                    End If
                                Next
                                ' Using Length as the new upper bound adds one slot at the end,
                                ' which is filled with the new record next. From an empty array
                                ' this gives one slot.
                                ReDim Preserve Tariff.TimeBilling.TimeBillingData(Tariff.TimeBilling.TimeBillingData.Length)

                                Dim se = CStr(s_time)
                                Dim ee = CStr(e_time)
                                ' The same padding turns start 7 and end 19 into "07:00  --
                                ' 19:00".
                                If se.Length = 1 Then se = "0" & se & ":00" Else se &= ":00"
                                If ee.Length = 1 Then ee = "0" & ee & ":00" Else ee &= ":00"
                                ' GetRandomString is called with 15 and the ten digit strings. The
                                ' listing and lookup branches read the ID through CLng, and a
                                ' 15-digit number fits in a Long.
                                ExistInterval = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                                ' The new record has eight fields: hour range, params(2) to
                                ' params(5), the ID in field 5, Int of the boolean in field 6 and
                                ' params(7) in field 7. Eight is exactly the minimum the listing
                                ' branch counts.
                                Tariff.TimeBilling.TimeBillingData(Tariff.TimeBilling.TimeBillingData.Length - 1) = se & "  --  " & ee & "||" & params(2) & "||" & params(3) & "||" & params(4) & "||" & params(5) & "||" & ExistInterval & "||" & Int(params(6)) & "||" & params(7)

                                ' ReDim without Preserve replaces each table with a fresh 7-by-24
                                ' array (days 0 to 6, hours 0 to 23) and drops old contents.
                                ' TimeBill then fills them from the updated records only.
                                ReDim Tariff.TimeBilling.TopRx24h(6, 23)
                                ReDim Tariff.TimeBilling.TopTx24h(6, 23)
                                ReDim Tariff.TimeBilling.Priority24h(6, 23)
                                ReDim Tariff.TimeBilling.Comment24h(6, 23)
                                ReDim Tariff.TimeBilling.Useds(6, 23)
                                ReDim Tariff.TimeBilling.Access(6, 23)
                                ' TimeBill gets the record array and the six tables. The rebuild
                                ' must follow the record edits above, or the tables would still
                                ' show the trimmed or dropped intervals.
                                TimeBill(Tariff.TimeBilling.TimeBillingData, Tariff.TimeBilling.TopRx24h, Tariff.TimeBilling.TopTx24h, Tariff.TimeBilling.Priority24h, Tariff.TimeBilling.Comment24h, Tariff.TimeBilling.Useds, Tariff.TimeBilling.Access)

                                ' The reply value is the new ID, the key needed to reach this
                                ' interval later under SPEEDANDTIMEINTERVALS.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ExistInterval, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)

                            Else
                                ' Invalid_data is reserved for a CheckPHPkeys rejection;
                                ' field-level format errors elsewhere use Bad_Number.
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                End Select
            ' The same trim-and-append routine, applied to TimeBilling2, the cost intervals. It
            ' sits directly under Path(3), so with CMD_Level 3 any BasePathLevel above 4 is
            ' refused.
            Case "ADDVARIABLETRAFFICCOSTINTERVAL"
                If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                ' Seven keys instead of eight, with no boolean slot. Field 6 of the new record is
                ' written as the literal "1", and params(6) goes to field 7.
                Dim params() As Object = {0, 0, 0.0#, 0.0#, 0.0#, "", 1}
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If SBG.CheckPHPkeys(PHPterminl, 7, params, dict) Then
                        Dim s_time = CInt(params(0))
                        Dim e_time = CInt(params(1))
                        Dim ExistInterval = ""

                        ' Overlap handling matches the speed-interval version step for step,
                        ' including the reverse scan and whole-record removal.
                        For i = Tariff.TimeBilling2.TimeBillingData.Length - 1 To 0 Step -1
                            Dim t = Split(Tariff.TimeBilling2.TimeBillingData(i), "||")
                            If t.Length > 1 Then
                                t = Split(t(0), "  --  ")
                                If t.Length > 1 Then
                                    Dim _StartHour = CInt(Split(t(0), ":")(0))
                                    Dim _EndHour = CInt(Split(t(1), ":")(0))
                                    Dim flag = False
                                    Dim ns = _StartHour
                                    Dim ne = _EndHour
                                    If _StartHour > s_time And _StartHour < e_time Then ns = e_time + 1 : flag = True
                                    If _EndHour > s_time And _EndHour < e_time Then ne = s_time - 1 : flag = True

                                    ' Example: existing 20:00 -- 23:00 against new 18 to 22 moves
                                    ' the start to 23 and keeps end 23. No drop condition holds,
                                    ' so the record is rewritten as 23:00 -- 23:00.
                                    If ne < 0 Or ne > 23 Or ns > 23 Or ns < 0 Or s_time > e_time Or (s_time < ns And e_time > ne) Or ns > ne Then
                                        'bad time cross

                                        Dim rec = Tariff.TimeBilling2.TimeBillingData

                                        ' The same shrink-and-copy removal as in the speed
                                        ' version, on TimeBilling2.
                                        ReDim Preserve Tariff.TimeBilling2.TimeBillingData(Tariff.TimeBilling2.TimeBillingData.Length - 2)
                                        Dim ii = 0
                                        For o = 0 To rec.Length - 1
                                            If Not i = o Then
                                                Tariff.TimeBilling2.TimeBillingData(ii) = rec(o)
                                                ii += 1
                                            End If
                                        Next
                                    Else
                                        If flag Then
                                            Dim nsh = CStr(ns)
                                            Dim neh = CStr(ne)
                                            If nsh.Length = 1 Then nsh = "0" & nsh & ":00" Else nsh &= ":00"
                                            If neh.Length = 1 Then neh = "0" & neh & ":00" Else neh &= ":00"
                                            Tariff.TimeBilling2.TimeBillingData(i) = Tariff.TimeBilling2.TimeBillingData(i).Replace(t(0) & "  --  " & t(1), nsh & "  --  " & neh)
                                            Try
                                                ExistInterval = t(5)
                                            Catch ex As Exception
                                                ErrorToLog(ex)
                                            End Try
                                        End If
                                    End If

                                End If
                            End If
                        Next
                        ' Grows TimeBilling2's record array by one slot for the new record.
                        ReDim Preserve Tariff.TimeBilling2.TimeBillingData(Tariff.TimeBilling2.TimeBillingData.Length)

                        Dim se = CStr(s_time)
                        Dim ee = CStr(e_time)
                        If se.Length = 1 Then se = "0" & se & ":00" Else se &= ":00"
                        If ee.Length = 1 Then ee = "0" & ee & ":00" Else ee &= ":00"
                        ExistInterval = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                        ' Same eight-field layout as the speed records, so the listing and lookup
                        ' branches under VARIABLETRAFFICCOSTINFO count and parse it the same way.
                        Tariff.TimeBilling2.TimeBillingData(Tariff.TimeBilling2.TimeBillingData.Length - 1) = se & "  --  " & ee & "||" & params(2) & "||" & params(3) & "||" & params(4) & "||" & params(5) & "||" & ExistInterval & "||1||" & params(6)


                        ' The TimeBilling2 tables are replaced by fresh 7-by-24 arrays before
                        ' TimeBill refills them from the updated cost records.
                        ReDim Tariff.TimeBilling2.TopRx24h(6, 23)
                        ReDim Tariff.TimeBilling2.TopTx24h(6, 23)
                        ReDim Tariff.TimeBilling2.Priority24h(6, 23)
                        ReDim Tariff.TimeBilling2.Comment24h(6, 23)
                        ReDim Tariff.TimeBilling2.Useds(6, 23)
                        ReDim Tariff.TimeBilling2.Access(6, 23)
                        ' The rebuild must follow the trimming, removal and append above for the
                        ' tables to match the stored records.
                        TimeBill(Tariff.TimeBilling2.TimeBillingData, Tariff.TimeBilling2.TopRx24h, Tariff.TimeBilling2.TopTx24h, Tariff.TimeBilling2.Priority24h, Tariff.TimeBilling2.Comment24h, Tariff.TimeBilling2.Useds, Tariff.TimeBilling2.Access)

                        ' Replies with the new cost-interval ID, then writes the action-log entry.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ExistInterval, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)

                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If


            ' A boolean tariff setting, converted explicitly with CBool once IsBoolean passes.
            Case "BLOCKWITHOUTMIKROAGENT"
                If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.BlockWithoutAgent, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If CStr(Value("value")).IsBoolean Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                        Tariff.BlockWithoutAgent = CBool(Value("value"))
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If

            ' DefaultBallance takes any numeric text through implicit conversion. Reads answer it
            ' as stored.
            Case "DEFAULTBALANCE"
                If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.DefaultBallance, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If IsNumeric(Value("value")) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                        Tariff.DefaultBallance = Value("value")
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If

            ' The option is read through CInt and written as CBool of a number. Writing 0 stores
            ' False and any other number stores True. Since CInt(True) is -1 in Visual Basic, a
            ' stored True is read back as -1 when the member holds a Boolean.
            Case "DEFAULTBALANCEALGORITM"
                If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Tariff.DefaultBallanceOption), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If IsNumeric(Value("value")) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                        Tariff.DefaultBallanceOption = CBool(Value("value"))
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If

            ' A boolean stored with CBool after IsBoolean passes, and logged like the other
            ' tariff-level edits.
            Case "INPUTTRAFWITHOUTPUT"
                If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.InputTrafWithOutput, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If CStr(Value("value")).IsBoolean Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                        Tariff.InputTrafWithOutput = CBool(Value("value"))
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If
            ' Stored in UseTimePay, which switches the variable-cost intervals in TimeBilling2 on
            ' this tariff.
            Case "USRVARIABLETRAFFICCOST"
                If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tariff.UseTimePay, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                    If CStr(Value("value")).IsBoolean Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                        WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Tariff.GUID)
                        Tariff.UseTimePay = CBool(Value("value"))
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                    End If
                Else
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                End If
            ' Cost intervals are addressed one level above speed intervals: the ID is Path(4) and
            ' the field name Path(5).
            Case "VARIABLETRAFFICCOSTINFO"
                CMD_Level = 4
                ' An empty Path(4) lists the IDs. With CMD_Level 4, the following test refuses any
                ' BasePathLevel above 5.
                If Path(4).Length = 0 Then

                    If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                    ' GET list of TimeBill ID
                    Dim SB = New StringBuilder
                    SB.Append("[")
                    ' The same reverse walk and eight-field count as the speed listing, so storage
                    ' order is reversed in the reply here too.
                    For i = Tariff.TimeBilling2.TimeBillingData.Count - 1 To 0 Step -1
                        Dim t = Split(Tariff.TimeBilling2.TimeBillingData(i), "||")

                        If t.Length > 7 Then
                            Dim GUID = CLng(t(5))
                            SB.Append(CStr(GUID) & If(i > 0, ",", ""))
                        End If
                    Next
                    SB.Append("]")

                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(SB.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                    SB.Clear()
                    SB = Nothing

                ElseIf IsNumeric(Path(4)) Then
                    ' Rounded by CLng like the speed-interval ID, so fractional text addresses the
                    ' nearest whole ID.
                    Dim ID = CLng(Path(4))

                    ' seek timebilling interval by identificator
                    For i = Tariff.TimeBilling2.TimeBillingData.Count - 1 To 0 Step -1
                        ' Cost records are parsed into the same object type as speed records.
                        ' Members keep their speed-oriented names while holding costs here.
                        Dim Tx = Tariff.TimeBilling2.TimeBillingData(i).ParseTimeSpan()
                        If Not IsNothing(Tx) Then
                            Dim GUID = Tx.GUID
                            ' The match at the highest index wins, as in the speed lookup.
                            If GUID = ID Then

                                ' Field names sit at Path(5), so once a record is found any
                                ' BasePathLevel above 6 is refused.
                                CMD_Level = 5

                                If BasePathLevel - 1 > CMD_Level Then GoTo badcmd

                                ' As in the speed branch, only a successful write sets this, and
                                ' only then is the record re-serialized.
                                Dim Flag_Changed = False
                                Select Case Path(5).ToUpper

                                    ' Comment writes skip the format check and accept any value
                                    ' once the permission passes.
                                    Case "COMMENT"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Comment, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                            Tx.Comment = Value("value")
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                            Flag_Changed = True
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)

                                        End If

                                    ' The hour is stored as given. Other cost records are not
                                    ' trimmed.
                                    Case "ENDHOUR"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.EndTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If IsNumeric(Value("value")) Then
                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                Tx.EndTime = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Flag_Changed = True
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                        End If


                                    ' INPUTTRAFFICCOST writes the TopRx member that speed
                                    ' intervals use for their input limit. The parsed structure is
                                    ' shared and only the meaning differs.
                                    Case "INPUTTRAFFICCOST"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.TopRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If IsNumeric(Value("value")) Then
                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                Tx.TopRx = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Flag_Changed = True
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                        End If


                                    ' OUTPUTTRAFFICCOST writes TopTx, the output side of the same
                                    ' pairing.
                                    Case "OUTPUTTRAFFICCOST"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.TopTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If IsNumeric(Value("value")) Then
                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                Tx.TopTx = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Flag_Changed = True
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                        End If
                                    ' CORRECTION reaches the same Correction member that the speed
                                    ' branch exposes as PRIORITY.
                                    Case "CORRECTION"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Correction, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If IsNumeric(Value("value")) Then
                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                Tx.Correction = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Flag_Changed = True
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                        End If
                                    ' The start hour is stored as given. The 24-hour tables for
                                    ' TimeBilling2 are rebuilt only by the add command.
                                    Case "STARTHOUR"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.StartTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If IsNumeric(Value("value")) Then
                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                Tx.StartTime = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Flag_Changed = True
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                        End If

                                    ' A boolean checked with IsBoolean, stored on the parsed
                                    ' record and written back by CompactTimeSpan.
                                    Case "ACCESS"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Access, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If CStr(Value("value")).IsBoolean Then
                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                Tx.Access = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Flag_Changed = True
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                        End If

                                    ' The day number is stored as given, on the 0-to-6 day axis
                                    ' used by the TimeBill tables.
                                    Case "DAYOFWEEK"
                                        If IsNothing(Value) Then SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Tx.Day, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction)) : Exit Sub
                                        If IsNumeric(Value("value")) Then
                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                Tx.Day = Value("value")
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                                Flag_Changed = True
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                            End If
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                                        End If

                                    ' Removal works as in the speed branch. No Value is needed,
                                    ' and Flag_Changed stays False so the shifted index i is not
                                    ' overwritten.
                                    Case "REMOVE"
                                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                            Dim lst = New List(Of String)
                                            lst.AddRange(Tariff.TimeBilling2.TimeBillingData)
                                            lst.RemoveAt(i)
                                            Tariff.TimeBilling2.TimeBillingData = lst.ToArray
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction))
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                        End If


                                    ' An unknown field on a found cost interval ends in the shared
                                    ' Bad_Path reply.
                                    Case Else

                                        GoTo badcmd
                                End Select

                                ' An empty CompactTimeSpan result leaves the stored cost record
                                ' unchanged.
                                If Flag_Changed Then
                                    Dim g = Tx.CompactTimeSpan
                                    If g.Length > 0 Then Tariff.TimeBilling2.TimeBillingData(i) = g
                                End If

                                ' Leaving here after a match means the Not_found reply below is
                                ' sent only when no ID matched.
                                Exit Sub

                            End If
                        End If
                    Next

                    ' Sent when no parsed cost record has the requested ID, including when
                    ' TimeBilling2 holds none.
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Interval not found!")
                Else
                    ' The segment after VARIABLETRAFFICCOSTINFO was neither empty nor numeric.
                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."))
                End If
            Case Else
' The label sits inside the outer Case Else, so every GoTo badcmd, including those from deep
' interval cases, ends on this one reply.
badcmd:
                ' The Bad_Path error carries the dotted request path and the fixed text "Unknown
                ' path!".
                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
        End Select
    End Sub

End Module
End Namespace
