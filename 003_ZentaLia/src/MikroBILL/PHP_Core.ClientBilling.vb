' Serves the billing branch of a dotted command path that a PHP terminal sends for a cashier. It
' reads or changes one client's tariff, speed limits, time-of-day intervals, traffic limits,
' services, scheduled payments and balance actions. A single Sub switches on Path(3), and for
' grouped keys on Path(4) to Path(6). Branches answer through the ServiceBG instance, either with
' MakePHPanswer wrapped by SendToPHP or with SendPHPerror and a PHP_State code. For most keys a
' Nothing Value means a read, and Value("value") carries a new setting. Multi-argument commands
' instead fill an Object array of defaults from dict through CheckPHPkeys.
Imports System.IO
Imports System.Net.Sockets
Imports MikroBILL.Settings
Imports Newtonsoft.Json.Linq


Namespace ZentaLia
Partial Module PHP_Core
    ''' <summary>
    ''' Handles one request whose Path(3) names a billing property or action for client Usr,
    ''' performed as cashier CIND. Path is indexed directly, up to Path(6) in the deepest branch,
    ''' with no length test, so the list must hold that many entries. The code treats an empty entry
    ''' as "no further segment". CMD_Level is ByRef, so the depth reached here is still visible to
    ''' the caller after return. Every reply is tagged with the whole path joined by dots, with
    ''' trailing dots trimmed. Those trailing dots come from empty segments.
    ''' </summary>
    Friend Sub PHP_Client_BillingInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, ByVal Usr As User, ByVal SBG As ServiceBG, ByVal CIND As CashierInfo, ByVal client As TcpClient, ByVal Value As Dictionary(Of String, Object), ByVal PHPterminl As ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, ByVal dict As Dictionary(Of String, Object))
        ' Level 3 is the segment read by the Select below. Grouped keys raise CMD_Level to 4, 5 or
        ' 6 before comparing it with BasePathLevel. The test "BasePathLevel - 1 > CMD_Level"
        ' refuses a request whose path is deeper than the level its handler consumes.
        CMD_Level = 3
        ' ToUpper makes key matching case-insensitive, so "money" and "Money" reach the same
        ' branch. Every nested Select below uses the same conversion on its own segment.
        Select Case Path(3).ToUpper
            Case "SPEEDLIMITSINFO"
                ' SPEEDLIMITSINFO is a group, and the property name comes from Path(4). Only
                ' ADDSPEEDANDTIMEINTERVAL and SPEEDANDTIMEINTERVALS below compare BasePathLevel
                ' with the raised level. The plain property entries never consult BasePathLevel,
                ' so segments after their key have no effect on them.
                CMD_Level = 4

                Select Case Path(4).ToUpper
                    ' Reads return Usr.Billing.UseTimeBilling as stored. A write is checked with
                    ' IsNumeric before the ProcessTarifs permission, so a caller without the
                    ' permission who sends text gets Bad_Number, not a permission error. That
                    ' order holds for every entry in this group. After both checks the posted
                    ' object is assigned directly, relying on VB's implicit conversion to the
                    ' property's type.
                    Case "USETIMEVARYINGSPEEDLIMITS"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.UseTimeBilling, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.UseTimeBilling = Value("value")
                                    ' A successful write answers with the literal "OK" rather than
                                    ' echoing the new value. Speed-limit writes do not write an
                                    ' action log entry, unlike ADDSPEEDANDTIMEINTERVAL.
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    ' Permission failures pass the cashier's login as the error
                                    ' detail, while type failures pass an empty string. The same
                                    ' split is used throughout the method.
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If


                    ' USEPERSONALSPEEDLIMITS reads and writes Usr.Billing.UsePersonalSpeed with
                    ' the numeric-then-permission order described above.
                    Case "USEPERSONALSPEEDLIMITS"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.UsePersonalSpeed, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.UsePersonalSpeed = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If

                    ' USEGUARANTEEDSPEED maps to Usr.Billing.UsePersonalGuarantieedSpeed.
                    ' GUARANTEEDSPEED and GUARANTEEDSPEEDALGORITM below map to
                    ' PersonalGuarantieedSpeed and PersonalGuarantieedType. Key names and property
                    ' names differ, so this mapping, not the spelling, decides which field
                    ' changes.
                    Case "USEGUARANTEEDSPEED"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.UsePersonalGuarantieedSpeed, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.UsePersonalGuarantieedSpeed = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If

                    ' The guaranteed speed itself, stored in PersonalGuarantieedSpeed. Any value
                    ' IsNumeric accepts is assigned, with no range test here.
                    Case "GUARANTEEDSPEED"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalGuarantieedSpeed, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.PersonalGuarantieedSpeed = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If
                    ' The algorithm selector is stored as a number in PersonalGuarantieedType. A
                    ' read sends back the stored value unchanged.
                    Case "GUARANTEEDSPEEDALGORITM"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalGuarantieedType, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.PersonalGuarantieedType = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")

                            End If

                        End If
                    ' PRIORITY in this group is the client-wide Usr.Billing.Priority. The PRIORITY
                    ' key under a single time interval further down writes TimePrms.Correction
                    ' instead.
                    Case "PRIORITY"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Priority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.Priority = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If
                    ' OUTPUTSPEEDLIMIT maps to TopTx and INPUTSPEEDLIMIT to TopRx. Output pairs
                    ' with Tx and input with Rx, the same pairing used by the day and month limit
                    ' groups.
                    Case "OUTPUTSPEEDLIMIT"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.TopTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.TopTx = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If
                    ' Input limit, held in Usr.Billing.TopRx and checked in the same order as the
                    ' other entries in this group.
                    Case "INPUTSPEEDLIMIT"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.TopRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.TopRx = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If

                    ' BURSTLENGTH maps to Usr.Billing.BurstTime and BURST to
                    ' Usr.Billing.BurstProz. Both take numeric values under ProcessTarifs.
                    Case "BURSTLENGTH"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.BurstTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.BurstTime = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If

                    ' Burst size, stored in BurstProz. A read returns the raw stored number.
                    Case "BURST"
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.BurstProz, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If IsNumeric(Value("value")) Then
                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                    Usr.Billing.BurstProz = Value("value")
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                End If


                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        End If

                    ' Adds a time-of-day interval from hour N to hour N2 carrying per-interval
                    ' values. It first trims or deletes stored intervals that overlap it, then
                    ' rebuilds the per-hour tables from the full record list. Arguments come from
                    ' dict, not from Value. A path deeper than level 4 is refused.
                    Case "ADDSPEEDANDTIMEINTERVAL"
                        If BasePathLevel - 1 > CMD_Level Then
                            GoTo Bad_Path
                        Else
                            ' Defaults for the eight arguments. After CheckPHPkeys succeeds, GZ(0)
                            ' and GZ(1) are used as the start and end hours, and GZ(2) to GZ(5)
                            ' are copied into record fields 1 to 4. GZ(6) is written through Int
                            ' as field 6 and GZ(7) becomes field 7. These positions must agree
                            ' with the record layout built below and with field 5, which the
                            ' interval listing reads as the id.
                            Dim GZ As Object() = {0, 0, 0.0, 0.0, 0.0, "", True, 1}
                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                ' GZ and dict are passed to CheckPHPkeys together with the count
                                ' 8. If the call returns False, Invalid_data is sent and the
                                ' stored intervals are left as they were. The permission check
                                ' above runs first, so an unauthorised caller never reaches
                                ' argument parsing.
                                If SBG.CheckPHPkeys(PHPterminl, 8, GZ, dict) Then
                                    ' The implicit conversion to Integer uses VB banker's rounding
                                    ' for fractional input: 9.5 becomes 10 and 10.5 also becomes
                                    ' 10. All overlap arithmetic below works on these whole hours.
                                    Dim N As Integer = GZ(0)
                                    Dim N2 As Integer = GZ(1)
                                    Dim Com = ""
                                    ' The loop walks backwards, so deleting record NN only shifts
                                    ' entries with higher indexes, which were already visited. A
                                    ' forward walk would skip the record that slides into a
                                    ' deleted slot. NN also stays a valid index into the shortened
                                    ' array on the next pass.
                                    For NN = Usr.Billing.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                        ' Records are strings with fields separated by "||". Field
                                        ' 0 holds the hour range "HH:00  --  HH:00", with two
                                        ' spaces on each side of the dashes. A record that does
                                        ' not split into at least two fields, or whose range lacks
                                        ' that separator, is left untouched.
                                        Dim SPLT = Split(Usr.Billing.TimeBilling.TimeBillingData(NN), "||")

                                        If SPLT.Length > 1 Then
                                            SPLT = Split(SPLT(0), "  --  ")

                                            If SPLT.Length > 1 Then
                                                ' Only the text before the first colon is used, so
                                                ' minutes are ignored and "08:30" reads as hour 8.
                                                ' Start_Hour and End_Hour keep the original values,
                                                ' and the New copies hold the adjusted ones.
                                                Dim Start_Hour = CInt(Split(SPLT(0), ":")(0))
                                                Dim End_Hour = CInt(Split(SPLT(1), ":")(0))

                                                Dim Subtructed = False

                                                Dim NewStartHour = Start_Hour
                                                Dim NewEndHour = End_Hour

                                                ' Both bounds are exclusive. An existing start
                                                ' strictly inside (N, N2) is pushed to N2 + 1.
                                                ' Example with new interval 10 to 14: an existing
                                                ' 12–18 becomes 15–18. An existing 08–20 fails both
                                                ' tests and is kept whole, so it still overlaps the
                                                ' new interval.
                                                If Start_Hour > N And Start_Hour < N2 Then
                                                    NewStartHour = N2 + 1
                                                    Subtructed = True
                                                End If

                                                ' An existing end strictly inside (N, N2) is pulled
                                                ' back to N - 1. With new interval 10 to 14, an
                                                ' existing 06–12 becomes 06–09. An existing end
                                                ' equal to N or N2 is not inside, so 06–10 is kept
                                                ' unchanged.
                                                If End_Hour > N And End_Hour < N2 Then
                                                    NewEndHour = N - 1
                                                    Subtructed = True
                                                End If


                                                ' And binds tighter than Or. A record is deleted if
                                                ' an adjusted hour is outside 0–23, N exceeds N2,
                                                ' the new interval strictly encloses it (N < start
                                                ' and N2 > end), or its start passes its end. With
                                                ' new 10–14, existing 11–13 becomes 15–09 and is
                                                ' deleted. Existing 10–12 becomes 10–09 and fails
                                                ' the last test. N > N2 ignores the record, so such
                                                ' input deletes every parsed record.
                                                If NewEndHour < 0 Or NewEndHour > 23 Or NewStartHour > 23 Or NewStartHour < 0 Or N > N2 Or N < NewStartHour And N2 > NewEndHour Or NewStartHour > NewEndHour Then
                                                    ' CPLStarter keeps the old array. ReDim Preserve
                                                    ' gives the field a new array one element shorter,
                                                    ' holding the first Length - 1 old entries. The loop
                                                    ' below then overwrites all its slots with the old
                                                    ' entries except index NN.
                                                    Dim CPLStarter = Usr.Billing.TimeBilling.TimeBillingData
                                                    ReDim Preserve Usr.Billing.TimeBilling.TimeBillingData(Usr.Billing.TimeBilling.TimeBillingData.Length - 2)
                                                    Dim Nct = 0
                                                    ' Nct advances only for kept entries, so everything
                                                    ' after NN slides down one place. With old entries
                                                    ' A, B, C and NN = 1, the field ends up as A, C.
                                                    For II = 0 To CPLStarter.Length - 1
                                                        If NN = II Then
                                                        Else
                                                            Usr.Billing.TimeBilling.TimeBillingData(Nct) = CPLStarter(II)
                                                            Nct += 1
                                                        End If
                                                    Next
                                                Else


                                                    ' When only one end moved, the record keeps all its
                                                    ' other fields and only the range text is rewritten.
                                                    ' Hours are padded to two digits: 9 becomes "09:00",
                                                    ' while 15 becomes "15:00".
                                                    If Subtructed Then
                                                        Dim Start_Hour_TXT As String = NewStartHour
                                                        Dim End_Hour_TXT As String = NewEndHour

                                                        If Start_Hour_TXT.Length = 1 Then
                                                            Start_Hour_TXT = "0" + Start_Hour_TXT + ":00"
                                                        Else
                                                            Start_Hour_TXT = Start_Hour_TXT + ":00"
                                                        End If
                                                        If End_Hour_TXT.Length = 1 Then
                                                            End_Hour_TXT = "0" + End_Hour_TXT + ":00"
                                                        Else
                                                            End_Hour_TXT = End_Hour_TXT + ":00"
                                                        End If

                                                        ' Replace swaps the original range text for the new
                                                        ' one, leaving the "||" fields after it as they
                                                        ' were. The original text is rebuilt from the two
                                                        ' split halves and the same separator. The match
                                                        ' therefore depends on the stored text using exactly
                                                        ' that spacing.
                                                        Usr.Billing.TimeBilling.TimeBillingData(NN) = Usr.Billing.TimeBilling.TimeBillingData(NN).Replace(SPLT(0) + "  --  " + SPLT(1), Start_Hour_TXT + "  --  " + End_Hour_TXT)



                                                        Try
                                                            Com = SPLT(5)
                                                        Catch ex As Exception
                                                            ErrorToLog(ex, "", False, False, False)
                                                        End Try
                                                    End If

                                                End If
                                            End If
                                        End If
                                    Next
                                    ' Using the current Length as the new upper bound grows the
                                    ' array by one element. The added record goes into that last
                                    ' slot. Deletions in the loop have already shrunk the array,
                                    ' so the new record lands after the surviving ones.
                                    ReDim Preserve Usr.Billing.TimeBilling.TimeBillingData(Usr.Billing.TimeBilling.TimeBillingData.Length)
                                    ' Assigning an Integer to a String yields its decimal digits,
                                    ' so padding only needs a length test. N = 7 gives "07:00" and
                                    ' N2 = 14 gives "14:00", matching the "HH:00" form the overlap
                                    ' loop parses.
                                    Dim Start_Hour_TXT_ADD As String = N
                                    Dim End_Hour_TXT_ADD As String = N2

                                    If Start_Hour_TXT_ADD.Length = 1 Then
                                        Start_Hour_TXT_ADD = "0" + Start_Hour_TXT_ADD + ":00"
                                    Else
                                        Start_Hour_TXT_ADD = Start_Hour_TXT_ADD + ":00"
                                    End If

                                    If End_Hour_TXT_ADD.Length = 1 Then
                                        End_Hour_TXT_ADD = "0" + End_Hour_TXT_ADD + ":00"
                                    Else
                                        End_Hour_TXT_ADD = End_Hour_TXT_ADD + ":00"
                                    End If

                                    ' GetRandomString receives 15 and the digits 0 to 9. Its
                                    ' result becomes field 5 of the new record and is also the
                                    ' reply. The interval listing later converts that field with
                                    ' CLng, and 15 decimal digits fit within Long's range.
                                    Com = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})


                                    ' The record layout is range || GZ(2) || GZ(3) || GZ(4) ||
                                    ' GZ(5) || id || Int(GZ(6)) || GZ(7), eight fields in all.
                                    ' That is why the listing requires more than seven parts. With
                                    ' N = 8 and N2 = 18, the record starts "08:00  --  18:00||".
                                    Usr.Billing.TimeBilling.TimeBillingData(Usr.Billing.TimeBilling.TimeBillingData.Length - 1) = Start_Hour_TXT_ADD & "  --  " & End_Hour_TXT_ADD & "||" & GZ(2) & "||" & GZ(3) & "||" & GZ(4) & "||" & GZ(5) & "||" & Com & "||" & Int(GZ(6)) & "||" & GZ(7)

                                    ' The six per-hour tables are replaced with new arrays indexed
                                    ' 0–6 by 0–23 before Core_Base.TimeBill receives them. Any
                                    ' slot TimeBill does not write therefore holds the element
                                    ' type's default, not data left over from intervals removed or
                                    ' trimmed above.
                                    Usr.Billing.TimeBilling.TopRx24h = New Single(6, 23) {} 'Rx
                                    Usr.Billing.TimeBilling.TopTx24h = New Single(6, 23) {} 'Tx
                                    Usr.Billing.TimeBilling.Priority24h = New Single(6, 23) {} 'Prioritet
                                    Usr.Billing.TimeBilling.Comment24h = New String(6, 23) {} 'Comment
                                    Usr.Billing.TimeBilling.Useds = New Boolean(6, 23) {} 'Usage
                                    Usr.Billing.TimeBilling.Access = New Boolean(6, 23) {}

                                    ' The rebuild runs once, after the record array is final, so
                                    ' the tables reflect the trimmed, deleted and added intervals
                                    ' together. Calling it inside the loop would rebuild from a
                                    ' half-edited list.
                                    Core_Base.TimeBill(Usr.Billing.TimeBilling.TimeBillingData, Usr.Billing.TimeBilling.TopRx24h, Usr.Billing.TimeBilling.TopTx24h, Usr.Billing.TimeBilling.Priority24h, Usr.Billing.TimeBilling.Comment24h, Usr.Billing.TimeBilling.Useds, Usr.Billing.TimeBilling.Access, False, False, False)

                                    ' The reply carries the new interval id rather than "OK". That
                                    ' id is the value to use as Path(5) under
                                    ' SPEEDANDTIMEINTERVALS.
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Com, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    ' The TariffEdit log entry names the cashier GUID and the
                                    ' client's short GUID with an empty comment. It is written
                                    ' after the reply has been sent.
                                    WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, "", "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        End If

                    Case "SPEEDANDTIMEINTERVALS"
                        ' SPEEDANDTIMEINTERVALS works at level 5. An empty Path(5) asks for the
                        ' list of interval ids. A numeric Path(5) selects one interval, and
                        ' Path(6) names the property or action to apply to it.
                        CMD_Level = 5
                        If Path(5).Length = 0 Then
                            If BasePathLevel - 1 > CMD_Level Then
                                GoTo Bad_Path
                            Else
                                ' The list is built by hand as a JSON-style array, walking from
                                ' the last record to the first. Records with fewer than eight "||"
                                ' fields are skipped. A comma follows each id except the one at
                                ' index 0, so ids 111, 222, 333 at indexes 0, 1, 2 give
                                ' "[333,222,111]".
                                Dim STRB = New Text.StringBuilder
                                STRB.Append("[")
                                For N = Usr.Billing.TimeBilling.TimeBillingData.Count - 1 To 0 Step -1
                                    Dim P = Split(Usr.Billing.TimeBilling.TimeBillingData(N), "||")
                                    If P.Length > 7 Then
                                        ' Field 5 is the id written by ADDSPEEDANDTIMEINTERVAL.
                                        ' CLng turns it back into a number, so a stored "007" is
                                        ' listed as 7.
                                        Dim GUID = CLng(P(5))
                                        STRB.Append(GUID & If(N > 0, ",", ""))

                                    End If
                                Next
                                STRB.Append("]")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(STRB.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                                ' The reply was already produced by ToString, so clearing and
                                ' dropping the builder here does not affect what was sent.
                                STRB.Clear()
                                STRB = Nothing
                            End If

                        Else
                            If IsNumeric(Path(5)) Then
                                ' The id is matched against the GUID that
                                ' JsonConversionExtensions.ParseTimeSpan reports for each record,
                                ' not against the raw field text. The search runs from the last
                                ' record to the first, so the highest-indexed match is used.
                                Dim GUID As Long = Path(5)
                                For N = Usr.Billing.TimeBilling.TimeBillingData.Count - 1 To 0 Step -1
                                    Dim TimePrms = JsonConversionExtensions.ParseTimeSpan(Usr.Billing.TimeBilling.TimeBillingData(N))
                                    ' A record that ParseTimeSpan cannot read yields Nothing and
                                    ' is passed over, so one unreadable record does not stop the
                                    ' search.
                                    If IsNothing(TimePrms) Then
                                    Else
                                        If TimePrms.GUID = GUID Then
                                            ' A match consumes Path(6), so the depth limit rises
                                            ' to 6 here. A longer path still gets Bad_Path even
                                            ' though the interval exists.
                                            CMD_Level = 6
                                            If BasePathLevel - 1 > CMD_Level Then
                                                GoTo Bad_Path
                                            Else
                                                ' NS records whether a write changed TimePrms. Only
                                                ' then is the record re-serialised and stored back.
                                                ' Reads leave NS False and never rewrite the stored
                                                ' text.
                                                Dim NS = False
                                                Select Case Path(6).ToUpper
                                                    ' COMMENT accepts any posted value without a type
                                                    ' check, so ProcessTarifs is the only condition for
                                                    ' a write. A read returns TimePrms.Comment as
                                                    ' parsed.
                                                    Case "COMMENT"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.Comment, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                TimePrms.Comment = Value("value")
                                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                NS = True
                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                            End If


                                                        End If
                                                    ' ENDHOUR writes TimePrms.EndTime from a numeric
                                                    ' value. Unlike ADDSPEEDANDTIMEINTERVAL, this path
                                                    ' does not trim neighbouring intervals or rebuild
                                                    ' the per-hour tables.
                                                    Case "ENDHOUR"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.EndTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If IsNumeric(Value("value")) Then
                                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                    TimePrms.EndTime = Value("value")
                                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                    NS = True
                                                                Else
                                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                                End If


                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                            End If


                                                        End If
                                                    ' INPUTTRAFFICCOST and OUTPUTTRAFFICCOST read and
                                                    ' write TimePrms.TopRx and TimePrms.TopTx. Use this
                                                    ' mapping, not the key names, when tracing which
                                                    ' field changes.
                                                    Case "INPUTTRAFFICCOST"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.TopRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If IsNumeric(Value("value")) Then
                                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                    TimePrms.TopRx = Value("value")
                                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                    NS = True
                                                                Else
                                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                                End If


                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                            End If


                                                        End If
                                                    ' Output counterpart of the entry above, held in
                                                    ' TimePrms.TopTx with the same numeric and
                                                    ' permission checks.
                                                    Case "OUTPUTTRAFFICCOST"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.TopTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If IsNumeric(Value("value")) Then
                                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                    TimePrms.TopTx = Value("value")
                                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                    NS = True
                                                                Else
                                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                                End If


                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                            End If


                                                        End If
                                                    ' PRIORITY on a single interval maps to
                                                    ' TimePrms.Correction.
                                                    Case "PRIORITY"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.Correction, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If IsNumeric(Value("value")) Then
                                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                    TimePrms.Correction = Value("value")
                                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                    NS = True
                                                                Else
                                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                                End If


                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                            End If


                                                        End If
                                                    ' STARTHOUR writes TimePrms.StartTime. Like ENDHOUR,
                                                    ' it changes only this interval's parsed data and
                                                    ' leaves other intervals as they are.
                                                    Case "STARTHOUR"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.StartTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If IsNumeric(Value("value")) Then
                                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                    TimePrms.StartTime = Value("value")
                                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                    NS = True
                                                                Else
                                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                                End If


                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                            End If


                                                        End If
                                                    ' ACCESS is the only interval property tested with
                                                    ' IsBoolean. A non-Boolean still gets Bad_Number,
                                                    ' the state this method uses for every type
                                                    ' mismatch.
                                                    Case "ACCESS"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.Access, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If IsBoolean(Value("value")) Then
                                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                    TimePrms.Access = Value("value")
                                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                    NS = True
                                                                Else
                                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                                End If


                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                            End If


                                                        End If
                                                    ' DAYOFWEEK stores the posted number in
                                                    ' TimePrms.Day. The accepted values are whatever
                                                    ' that assignment takes, since no range test is made
                                                    ' here.
                                                    Case "DAYOFWEEK"
                                                        If IsNothing(Value) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TimePrms.Day, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            If IsNumeric(Value("value")) Then
                                                                If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                                    TimePrms.Day = Value("value")
                                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                                    NS = True
                                                                Else
                                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                                End If

                                                            Else
                                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                            End If

                                                        End If
                                                    ' REMOVE copies the array into a List, drops index N
                                                    ' where the match was found and stores the shorter
                                                    ' array. NS stays False, so the write-back below is
                                                    ' skipped. Writing to index N after removal would
                                                    ' overwrite the record that slid into that slot.
                                                    Case "REMOVE"
                                                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                            Dim Lst As New List(Of String)
                                                            Lst.AddRange(Usr.Billing.TimeBilling.TimeBillingData)
                                                            Lst.RemoveAt(N)
                                                            Usr.Billing.TimeBilling.TimeBillingData = Lst.ToArray

                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                        End If

                                                    Case Else
                                                        GoTo Bad_Path
                                                End Select
                                                ' CompactTimeSpan turns the edited TimePrms back
                                                ' into a record string. An empty result leaves the
                                                ' stored record as it was.
                                                If NS Then
                                                    Dim NewDayCompactInfo = JsonConversionExtensions.CompactTimeSpan(TimePrms)
                                                    If NewDayCompactInfo.Length > 0 Then
                                                        Usr.Billing.TimeBilling.TimeBillingData(N) = NewDayCompactInfo
                                                    End If
                                                End If

                                            End If
                                            ' After any handled match, whether a read, a write or
                                            ' an error inside the Select, control jumps past the
                                            ' not-found error. Case Else goes to Bad_Path instead
                                            ' and never reaches this line.
                                            GoTo Path_fineded
                                        End If
                                    End If

                                Next
                                ' Reached only when the loop finishes without finding the
                                ' requested id.
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Interval not found!")

' The label sits inside the numeric branch, so the Else below still answers a non-numeric Path(5).
Path_fineded:
                            Else
                                ' A Path(5) that is neither empty nor numeric gets Bad_Number
                                ' rather than Bad_Path.
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If


                        End If

                End Select
            ' From here most level-3 keys check depth first, with CMD_Level still 3, so any
            ' segment after the key is refused. Here permission is tested before type, the reverse
            ' of the speed-limit group. A cashier without ChangeBallance who sends text therefore
            ' gets a permission error. A successful write is logged as ClientEdited, with
            ' Usr.Autorize.Client as the log text.
            Case "PERSONALFEE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFee, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalFee = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' This Boolean flag goes to Usr.Billing.PersonalFeeDisableAtTariffChanged under
            ' ChangeBallance. IsBoolean gates the write, and a failure reports Bad_Number.
            Case "PERSONALFEEDISABLEATTARIFFCHANGED"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFeeDisableAtTariffChanged, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsBoolean(Value("value")) Then
                                Usr.Billing.PersonalFeeDisableAtTariffChanged = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' Same pattern as the entry above, applied to PersonalCreditDisableAtTariffChanged.
            Case "PERSONALCREDITDISABLEATTARIFFCHANGED"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalCreditDisableAtTariffChanged, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsBoolean(Value("value")) Then
                                Usr.Billing.PersonalCreditDisableAtTariffChanged = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If

            ' Both EditMoneyStat and ChangeBallance must be granted, and And evaluates both calls.
            ' NewOneData starts with a pay date one day from now, and positions 1, 2 and 3 feed
            ' the ScheduledPayingInfo constructor. CheckPHPkeys fills the array from dict, and
            ' False sends Invalid_data.
            Case "ADDSCHEDULEDPAYING"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.EditMoneyStat) And CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim NewOneData As Object() = {Now.AddDays(1), 0, "", 0}
                        If SBG.CheckPHPkeys(PHPterminl, 4, NewOneData, dict) Then
                            ' The new entry is bound to Usr at construction and gets a fresh id
                            ' from GetRandomString with 7 and the digits 0 to 9. That id is what
                            ' the reply returns and what SCHEDULEDPAYING.<id> later looks up.
                            Dim NewPayInfo = New User.BillingInfo.ScheduledPayingInfo(NewOneData(0), NewOneData(1), NewOneData(2), Usr, GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), NewOneData(3))
                            ' AddRange copies the user's negative- and positive-balance day
                            ' collections into new lists. ProcessNewFee therefore works on its own
                            ' lists, and changes it makes to them do not reach Usr.Billing.
                            Dim LastDaysClnt As New List(Of Date), LastDaysSrc As New List(Of Date)
                            LastDaysClnt.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                            LastDaysSrc.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                            ' PlannedPaySize takes whatever ProcessNewFee returns for this entry.
                            ' It is computed before the entry joins ScheduledPaying, so the
                            ' calculation does not see it in the client's list.
                            NewPayInfo.PlannedPaySize = Core_Base.BG_Fee.ProcessNewFee(NewPayInfo, LastDaysClnt, LastDaysSrc, 0, False, False, 0, True, False, 0, False, False, False, False, False)
                            ' The log records the new id and comment before the reply is sent. The
                            ' entry is added to Usr.Billing.ScheduledPaying only after its id has
                            ' been sent back.
                            WriteActionLog(InitiatorAction.ClientScheduledPaymentAdd, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, NewPayInfo.GUID, NewPayInfo.Comment, "", "")
                            If Not IsNothing(NewPayInfo) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(NewPayInfo.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Usr.Billing.ScheduledPaying.Add(NewPayInfo)

                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' ARCHIVEDDATE is read-only. Any posted Value gets ReadonlyErr, the same handling used
            ' by each read-only key below.
            Case "ARCHIVEDDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.ArchivedDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            ' EditClient governs this flag. When the posted Boolean equals the stored one, nothing
            ' is changed, queued or logged. A change flips the flag, writes a money-history row
            ' and logs ClientEdited.
            Case "AUTOPROMISEPAYMENT"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.AutoPromisePay, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsBoolean(Value("value")) Then

                                If Usr.Billing.AutoPromisePay <> Value("value") Then
                                    Usr.Billing.AutoPromisePay = Value("value")

                                    ' WaitNewCash is called after the flag changes and before the
                                    ' balance is read for the money row.
                                    WaitNewCash(Usr)
                                    ' The row's description comes from Core_Base.Strings, choosing
                                    ' between two entries by the new flag value.
                                    Dim NewDescr = If(Usr.Billing.AutoPromisePay, Core_Base.Strings(1755), Core_Base.Strings(1756))

                                    ' The queued `moneys` row has a cash value of '0' and the
                                    ' current balance in actball. The balance is rounded to two
                                    ' places away from zero, and any comma is replaced by a dot.
                                    ' So 12.345 is written as "12.35" whatever decimal separator
                                    ' the culture uses. Text fields go through EscapeString before
                                    ' concatenation.
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(CStr(Usr.Autorize.MoneyAccountOrShortGUID)) & "','" & DateToUNIXtime2(Now) & "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(NewDescr) & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',26, '" & CIND.GUID & "', '0', '0','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' PUBLICOFFERACCEPTED stores a Boolean in Usr.Billing.OfertaAccepted under EditClient.
            ' A successful write is logged as ClientEdited.
            Case "PUBLICOFFERACCEPTED"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.OfertaAccepted, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsBoolean(Value("value")) Then
                                Usr.Billing.OfertaAccepted = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If

                End If
            ' The target is passed to GetDateFromWEBformat, and the method makes no separate
            ' assignment. Its Boolean result chooses between "OK" with a log entry and Bad_Date.
            Case "CREATIONDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.CreationDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else

                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If GetDateFromWEBformat(Value("value"), Usr.Billing.CreationDate) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' DAYSTOSTOP is read-only and comes from Usr.ActiveState.DaysToStop3, not from the
            ' Billing object used elsewhere in this method.
            Case "DAYSTOSTOP"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.DaysToStop3, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Interfaces are exchanged by GUID but stored by name. A read looks up
            ' Usr.Autorize.InterfaseName and answers its GUID, or -1 when nothing matches. A write
            ' looks up the posted GUID and stores that interface's InterfaceName.
            Case "DEFAULTINTERFACE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        Dim Index = FindBallancedInterfaceIndex2(Usr.Autorize.InterfaseName)
                        If Not IsNothing(Index) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Index.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsNumeric(Value("value")) Then
                                Dim Index = FindBallancedInterfaceIndexFromGUID2(Value("value"))
                                If Not IsNothing(Index) Then
                                    Usr.Autorize.InterfaseName = Index.InterfaceName
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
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
                End If
            ' Same GUID-to-name exchange as DEFAULTINTERFACE, applied to
            ' Usr.Billing.WAN_Interface.
            Case "WAN_INTERFACE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        Dim Index = FindBallancedInterfaceIndex2(Usr.Billing.WAN_Interface)
                        If Not IsNothing(Index) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Index.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsNumeric(Value("value")) Then
                                Dim Index = FindBallancedInterfaceIndexFromGUID2(Value("value"))
                                If Not IsNothing(Index) Then
                                    Usr.Billing.WAN_Interface = Index.InterfaceName
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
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
                End If
            ' PROMISEPAYMENTPREVSIZE, PROMISEPAYMENTPREVCOST and PROMISEDPAYMENTLASTDATE are
            ' read-only views of DelayedPayPrevSize, PrevDelayedFeeCost and DelayedPayStartIn.
            Case "PROMISEPAYMENTPREVSIZE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.DelayedPayPrevSize, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            Case "PROMISEPAYMENTPREVCOST"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PrevDelayedFeeCost, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            Case "PROMISEDPAYMENTLASTDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.DelayedPayStartIn, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            ' Answers the earliest date the reservation can be stopped: ReservationStart plus
            ' Reserving.MinReservingDays. A start with a 30-day minimum gives a date 30 days
            ' later. Date.MinValue is sent when there is no Reserving object, or when
            ' ReservationStart equals Date.MaxValue, which the code does not add to.
            Case "CANSTOPRESERVINGAT"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        Dim BDR = Date.MinValue
                        If Not IsNothing(Usr.Billing.Reserving) Then
                            Try
                                ' AddDays throws when the sum would pass Date.MaxValue. The
                                ' exception is logged and Date.MinValue is still sent as the
                                ' answer.
                                If Usr.Billing.ReservationStart <> Date.MaxValue Then BDR = Usr.Billing.ReservationStart.AddDays(Usr.Billing.Reserving.MinReservingDays)
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try

                        End If
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(BDR, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If

            ' A write needs a numeric GUID, checked before EditClient, and the group must be
            ' listed in CIND.LinkedObjects. An unknown group and a group not linked to this
            ' cashier get the same Not_found reply. The group is applied by name through SetGroup.
            Case "GROUP"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Group.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                    Else
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                Dim Index = FindGroupIndexFromGUID(Value("value"))

                                If Not IsNothing(Index) Then
                                    If CIND.LinkedObjects.IndexOf(Index.GUID) > -1 Then
                                        Usr.Billing.SetGroup(Index.Name, False, False, True)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Group not found!")
                                    End If
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Group not found!")
                                End If

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If


                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    End If

                End If

            ' LASTCASHADD is read-only and returns Usr.Billing.LastCashAdd.
            Case "LASTCASHADD"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.LastCashAdd, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            ' Reads return Usr.Billing.FeeDate. A write under ChangeBallance converts the posted
            ' value with CDate and passes it to SetLastFeeDate with the cashier as initiator. This
            ' method writes no log of its own for it.
            Case "LASTFEEDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.FeeDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            SetLastFeeDate(Usr, CDate(Value("value")), False, InitiatorType.CashierAPI, CIND.GUID, False, Nothing)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    End If
                End If

            ' LASTFEEDATE2 is a read-only view of LastFeeWriteOff, separate from the writable
            ' FeeDate above.
            Case "LASTFEEDATE2"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.LastFeeWriteOff, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            ' The balance is converted with CDec before replying, so it is sent as a Decimal.
            ' Changing it goes through ADDCASH or SETCASH instead.
            Case "MONEY"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CDec(Usr.Billing.Money), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            ' NEXTTARIFF, NEXTTARIFFCHANGEDATE, NEXTTARIFFATPAYTIME and CURRTARIFFACTIVATED are
            ' read-only. The next tariff is set through SETNEXTTARIFF.
            Case "NEXTTARIFF"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else

                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.NextTarif, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            Case "NEXTTARIFFCHANGEDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.NextTarifChangeDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "NEXTTARIFFATPAYTIME"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.NextTariffAtPayTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If

                End If
            Case "CURRTARIFFACTIVATED"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.CurrTarifActivated, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' PERSONALCREDIT takes a numeric amount under ChangeBallance. The credit entries here
            ' do not write an action log entry, unlike the personal fee entries.
            Case "PERSONALCREDIT"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalCredit, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalCredit = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' The credit algorithm is sent as its Integer value through CInt and accepted back
            ' from any numeric value.
            Case "PERSONALCREDITALGORITM"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else

                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Usr.Billing.PersonalCreditAlgoritm), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalCreditAlgoritm = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' Reads pass the stored flag through Int before replying, and writes require IsBoolean
            ' under ChangeBallance.
            Case "PERSONALCREDITAUTODISABLE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else

                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Int(Usr.Billing.PersonalCreditPlaneDisable), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsBoolean(Value("value")) Then
                                Usr.Billing.PersonalCreditPlaneDisable = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' The date is parsed into PersonalCreditDisableTime through GetDateFromWEBformat. A
            ' parse failure here reports Bad_Number, whereas CREATIONDATE reports Bad_Date.
            Case "PERSONALCREDITAUTODISABLEDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalCreditDisableTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else

                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then

                            If GetDateFromWEBformat(Value("value"), Usr.Billing.PersonalCreditDisableTime) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' The fee counterparts of the credit entries behave the same, except that each
            ' successful write also logs ClientEdited.
            Case "PERSONALFEEALGORITM"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else

                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Usr.Billing.PersonalFeeAlgoritm), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalFeeAlgoritm = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' Boolean flag PersonalFeePlaneDisable, read as stored and written under
            ' ChangeBallance after IsBoolean.
            Case "PERSONALFEEAUTODISABLE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFeePlaneDisable, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsBoolean(Value("value")) Then
                                Usr.Billing.PersonalFeePlaneDisable = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' Fee auto-disable date, parsed through GetDateFromWEBformat into
            ' PersonalFeeDisableTime. A parse failure also reports Bad_Number.
            Case "PERSONALFEEAUTODISABLEDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFeeDisableTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else

                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then

                            If GetDateFromWEBformat(Value("value"), Usr.Billing.PersonalFeeDisableTime) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' REMOVEDDATE is a read-only view of Usr.Billing.RemovedDate.
            Case "REMOVEDDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.RemovedDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "SCHEDULEDPAYING"
                ' An empty Path(4) lists scheduled-payment ids while CMD_Level is still 3. A
                ' numeric Path(4) selects one entry and a non-numeric one gets Bad_Number.
                If Path(4).Length = 0 Then
                    If BasePathLevel - 1 > CMD_Level Then
                        GoTo Bad_Path
                    Else
                        Dim STRB = New Text.StringBuilder
                        STRB.Append("[")
                        ' Walks from the last entry to the first, skipping Nothing entries and
                        ' those flagged IsSystemPayment. System payments are therefore never
                        ' listed by id.
                        For N = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim GobjInfo = Usr.Billing.ScheduledPaying(N)

                            If Not IsNothing(GobjInfo) Then
                                If Not GobjInfo.IsSystemPayment Then STRB.Append(GobjInfo.GUID & ",")
                            End If
                        Next
                        ' The trailing comma is removed only when something was appended. "["
                        ' alone has length 1 and becomes "[]", while "[5,9," loses its last comma
                        ' to become "[5,9]".
                        If STRB.Length > 2 Then
                            STRB.Length -= 1
                        End If
                        STRB.Append("]")
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(STRB.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                        STRB.Clear()
                        STRB = Nothing
                    End If
                Else
                    If IsNumeric(Path(4)) Then
                        ' A numeric Path(4) is an entry id and Path(5) names the field, so the
                        ' depth limit jumps to 5. ChangeBallance is required for every field here,
                        ' and each one acts on Value rather than offering a read.
                        CMD_Level = 5
                        If BasePathLevel - 1 > CMD_Level Then
                            GoTo Bad_Path
                        Else
                            If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                Dim Gobj As User.BillingInfo.ScheduledPayingInfo = FindScheduledPayFromGUID(Usr, CLng(Path(4)))
                                If Not IsNothing(Gobj) Then
                                    Select Case Path(5).ToUpper
                                        ' COMMENT stores any posted value in Gobj.Comment without
                                        ' a type check and logs ClientScheduledPaymentEdit.
                                        Case "COMMENT"
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")

                                            Gobj.Comment = Value("value")
                                        ' PAYDATE is parsed into Gobj.PayDate through
                                        ' GetDateFromWEBformat. Failure answers Bad_Date.
                                        Case "PAYDATE"
                                            If GetDateFromWEBformat(Value("value"), Gobj.PayDate) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                            End If

                                        ' PAYSIZE and PERIODTYPE accept numeric values only and
                                        ' assign them directly to the entry found by id.
                                        Case "PAYSIZE"
                                            If IsNumeric(Value("value")) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Gobj.PaySize = Value("value")
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                            End If

                                        Case "PERIODTYPE"
                                            If IsNumeric(Value("value")) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Gobj.PeriodType = Value("value")
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")

                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                            End If


                                        ' List.Remove drops the first element equal to Gobj. That
                                        ' is the entry FindScheduledPayFromGUID returned unless
                                        ' Equals is overridden.
                                        Case "REMOVE"
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            WriteActionLog(InitiatorAction.ClientScheduledPaymentRemove, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")

                                            Usr.Billing.ScheduledPaying.Remove(Gobj)


                                        Case Else
                                            GoTo Bad_Path
                                    End Select

                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Scheduled pay not found!")
                                End If

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If

                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "DAYLIMITSINFO"
                ' CMD_Level is set to 4 before the depth check. EditClient is required for reads
                ' as well as writes, because the permission test wraps the whole inner Select.
                CMD_Level = 4
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Select Case Path(4).ToUpper

                            ' CURDAYSTART is parsed into Usr.DayTrafLimits.CurDayStart through
                            ' GetDateFromWEBformat. Failure answers Bad_Number.
                            Case "CURDAYSTART"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.CurDayStart, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else

                                    If GetDateFromWEBformat(Value("value"), Usr.DayTrafLimits.CurDayStart) Then
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If
                                End If

                            ' Traffic counters are not assigned directly. SetUserTraffic receives
                            ' all six counters (day in/out, month in/out, total in/out), with only
                            ' the day incoming one replaced by the posted value. The rest are
                            ' passed as currently stored.
                            Case "CURDAYTRAFFICINCOMING"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.CurDayTraffic, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                                Else
                                    If IsNumeric(Value("value")) Then
                                        SetUserTraffic(Usr, Value("value"), Usr.DayTrafLimits.CurDayTrafficOut, Usr.MonthTrafLimits.CurMonthTraffic, Usr.MonthTrafLimits.CurMonthTrafficOut, Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID, Nothing)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            ' The same call, with the posted value in the second counter position
                            ' (day outgoing).
                            Case "CURDAYTRAFFICOUTGOING"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.CurDayTrafficOut, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                                Else
                                    If IsNumeric(Value("value")) Then
                                        SetUserTraffic(Usr, Usr.DayTrafLimits.CurDayTraffic, Value("value"), Usr.MonthTrafLimits.CurMonthTraffic, Usr.MonthTrafLimits.CurMonthTrafficOut, Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID, Nothing)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If


                                End If

                            ' MAXDAYTRAFFIC is assigned directly, bypassing SetUserTraffic,
                            ' because it is a limit rather than a counter.
                            Case "MAXDAYTRAFFIC"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MaxDayTraffic, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MaxDayTraffic = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If


                                End If

                            ' MININPUTLIMIT and MINOUTPUTLIMIT map to MinimumLimitRx and
                            ' MinimumLimitTx.
                            Case "MININPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinimumLimitRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinimumLimitRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If


                                End If

                            Case "MINOUTPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinimumLimitTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinimumLimitTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If


                                End If
                            ' MINPRIORITY maps to MinStepedPriority. STEPINPUTSPEED and
                            ' STEPOUTPUTSPEED below map to MinStepedRx and MinStepedTx.
                            Case "MINPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinStepedPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinStepedPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            Case "STEPINPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinStepedRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinStepedRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            Case "STEPOUTPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinStepedTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinStepedTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            ' STEPPRIORITY maps to DayTrafLimits.StepPriority and accepts any
                            ' numeric value.
                            Case "STEPPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.StepPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.StepPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If
                                End If


                            ' TRAFLIMACTIVE can only be read, and writes get ReadonlyErr.
                            Case "TRAFLIMACTIVE"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.TrafLimActive, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                End If

                            ' BLOCKONZERO is a Boolean flag. A non-Boolean gets Bad_Number, as
                            ' elsewhere in this method.
                            Case "BLOCKONZERO"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.BlockOnZero, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsBoolean(Value("value")) Then
                                        Usr.DayTrafLimits.BlockOnZero = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If
                                End If

                            ' Unknown day-limit keys go to Bad_Path.
                            Case Else
                                GoTo Bad_Path
                        End Select
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If

            Case "MONTHLIMITSINFO"
                ' Mirrors DAYLIMITSINFO for the month counters and limits, with the same level,
                ' depth and EditClient rules. It adds one extra flag, RESETTRAFFICON1STDAYINMONTH.
                CMD_Level = 4
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Select Case Path(4).ToUpper

                            Case "CURMONTHSTART"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.CurMonthStart, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else

                                    If GetDateFromWEBformat(Value("value"), Usr.MonthTrafLimits.CurMonthStart) Then
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If
                                End If

                            ' The posted month incoming value fills the third SetUserTraffic
                            ' position, and the day and total counters are passed as stored.
                            Case "CURMONTHTRAFFICINCOMING"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.CurMonthTraffic, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                                Else
                                    If IsNumeric(Value("value")) Then
                                        SetUserTraffic(Usr, Usr.DayTrafLimits.CurDayTraffic, Usr.DayTrafLimits.CurDayTrafficOut, Value("value"), Usr.MonthTrafLimits.CurMonthTrafficOut, Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID, Nothing)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            ' The posted month outgoing value fills the fourth position.
                            Case "CURMONTHTRAFFICOUTGOING"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.CurMonthTrafficOut, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)

                                Else
                                    If IsNumeric(Value("value")) Then
                                        SetUserTraffic(Usr, Usr.DayTrafLimits.CurDayTraffic, Usr.DayTrafLimits.CurDayTrafficOut, Usr.MonthTrafLimits.CurMonthTraffic, Value("value"), Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID, Nothing)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If
                                End If

                            ' MAXMONTHTRAFFIC is assigned directly to
                            ' MonthTrafLimits.MaxMonthTraffic.
                            Case "MAXMONTHTRAFFIC"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MaxMonthTraffic, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MaxMonthTraffic = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            ' Monthly minimum input and output limits, mapped to MinimumLimitRx
                            ' and MinimumLimitTx on MonthTrafLimits.
                            Case "MININPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinimumLimitRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinimumLimitRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            Case "MINOUTPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinimumLimitTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinimumLimitTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If


                                End If
                            ' Monthly step settings map to MinStepedPriority, MinStepedRx,
                            ' MinStepedTx and StepPriority, matching the day group.
                            Case "MINPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinStepedPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinStepedPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            Case "STEPINPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinStepedRx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinStepedRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            Case "STEPOUTPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinStepedTx, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinStepedTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            Case "STEPPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.StepPriority, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.StepPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If

                                End If

                            ' Read-only monthly limit-active state.
                            Case "TRAFLIMACTIVE"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.TrafLimActive, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                End If

                            Case "BLOCKONZERO"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.BlockOnZero, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsBoolean(Value("value")) Then
                                        Usr.MonthTrafLimits.BlockOnZero = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If
                                End If
                            ' Boolean flag stored in MonthTrafLimits.ResetTrafficOn1stDayInMonth,
                            ' written without an action log entry.
                            Case "RESETTRAFFICON1STDAYINMONTH"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.ResetTrafficOn1stDayInMonth, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsBoolean(Value("value")) Then
                                        Usr.MonthTrafLimits.ResetTrafficOn1stDayInMonth = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                    End If
                                End If
                            Case Else
                                GoTo Bad_Path
                        End Select
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If

                End If
            Case "SERVICES"
                ' An empty Path(4) lists the client's services and is read-only. A numeric Path(4)
                ' selects one current service for reading or editing.
                If Path(4).Length = 0 Then
                    If BasePathLevel - 1 > CMD_Level Then
                        GoTo Bad_Path
                    Else
                        If IsNothing(Value) Then
                            Dim STRB = New Text.StringBuilder
                            STRB.Append("[")
                            ' The list combines each CurServices entry by DstGUID with up to three
                            ' more ids. DelayedFeeGUID is added while a promised payment is
                            ' active, TurboGUID while turbo is active and ReservingParentGUID
                            ' while reservation is active. One service plus turbo gives, for
                            ' example, "[41,77]".
                            For N = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                                Dim CLserv = Usr.Billing.CurServices(N)

                                STRB.Append(CLserv.DstGUID & ",")
                            Next


                            If IsPromisedPay(Usr, 0, False, False) Then STRB.Append(Usr.Billing.DelayedFeeGUID & ",")

                            If IsTurbo(Usr, 0) Then STRB.Append(Usr.Billing.TurboGUID & ",")
                            If IsReserving(Usr, 0) Then STRB.Append(Usr.Billing.ReservingParentGUID & ",")
                            ' The same trailing-comma trim as the scheduled-payment list: an empty
                            ' result becomes "[]".
                            If STRB.Length > 2 Then
                                STRB.Length -= 1
                            End If

                            STRB.Append("]")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(STRB.ToString, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)


                            STRB.Clear()
                            STRB = Nothing
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If

                    End If
                Else
                    If IsNumeric(Path(4)) Then
                        ' The id is resolved against the client's own service handlers with
                        ' FindServiceHandlerFromGUID, not the global catalogue. ProcessServices is
                        ' required even for reads, and writes also need ChangeBallance.
                        CMD_Level = 5
                        If BasePathLevel - 1 > CMD_Level Then
                            GoTo Bad_Path
                        Else
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                Dim Gobj As CurServiceInfo = FindServiceHandlerFromGUID(Usr, CLng(Path(4)))
                                If Not IsNothing(Gobj) Then
                                    Select Case Path(5).ToUpper
                                        ' The service's LastFeeDate is read as stored or parsed
                                        ' through GetDateFromWEBformat. A successful write logs
                                        ' ClientSetServiceFeeDate rather than ClientEdited.
                                        Case "LASTFEEDATE"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Gobj.LastFeeDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                    If GetDateFromWEBformat(Value("value"), Gobj.LastFeeDate) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        WriteActionLog(InitiatorAction.ClientSetServiceFeeDate, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, "", "", "")
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                    End If

                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                End If

                                            End If
                                        ' PAYSCOUNT returns Gobj.CurPays and STARTDATE returns
                                        ' Gobj.StartDate. Both are read-only.
                                        Case "PAYSCOUNT"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Gobj.CurPays, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                            End If


                                        Case "STARTDATE"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Gobj.StartDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                            End If


                                        ' The per-service fee settings below repeat the depth test
                                        ' with the same BasePathLevel and CMD_Level as the test
                                        ' above, then follow the same rules as their client-level
                                        ' namesakes.
                                        Case "PERSONALFEEDISABLEATTARIFFCHANGED"
                                            If BasePathLevel - 1 > CMD_Level Then
                                                GoTo Bad_Path
                                            Else
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Gobj.PersonalFeeDisableAtTariffChanged, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsBoolean(Value("value")) Then
                                                            Gobj.PersonalFeeDisableAtTariffChanged = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        ' Per-service fee auto-disable date, parsed into
                                        ' Gobj.PersonalFeeDisableTime. Failure answers Bad_Number.
                                        Case "PERSONALFEEAUTODISABLEDATE"
                                            If BasePathLevel - 1 > CMD_Level Then
                                                GoTo Bad_Path
                                            Else
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Gobj.PersonalFeeDisableTime, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else

                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then

                                                        If GetDateFromWEBformat(Value("value"), Gobj.PersonalFeeDisableTime) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                        End If

                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        ' The per-service fee algorithm is sent as an Integer via
                                        ' CInt and accepted from any numeric value.
                                        Case "PERSONALFEEALGORITM"
                                            If BasePathLevel - 1 > CMD_Level Then
                                                GoTo Bad_Path
                                            Else

                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Gobj.PersonalFeeAlgoritm), Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsNumeric(Value("value")) Then
                                                            Gobj.PersonalFeeAlgoritm = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If

                                                End If
                                            End If

                                        ' Per-service auto-disable flag, written only after
                                        ' IsBoolean.
                                        Case "PERSONALFEEAUTODISABLE"
                                            If BasePathLevel - 1 > CMD_Level Then
                                                GoTo Bad_Path
                                            Else
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Gobj.PersonalFeePlaneDisable, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsBoolean(Value("value")) Then
                                                            Gobj.PersonalFeePlaneDisable = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        ' The per-service personal fee amount, written to
                                        ' Gobj.PersonalFee after IsNumeric under ChangeBallance.
                                        Case "PERSONALFEE"
                                            If BasePathLevel - 1 > CMD_Level Then
                                                GoTo Bad_Path
                                            Else
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Gobj.PersonalFee, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsNumeric(Value("value")) Then
                                                            Gobj.PersonalFee = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If

                                        Case Else
                                            GoTo Bad_Path
                                    End Select

                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Service not found!")
                                End If

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                            End If

                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If

            ' SPENTMONEY is a read-only view of Usr.Billing.SpentMoney.
            Case "SPENTMONEY"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.SpentMoney, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' STARTDATE and STOPDATE here are the client's Usr.Autorize dates, not a service's.
            ' Writes need ChangeBallance and go through GetDateFromWEBformat, and success logs
            ' ClientEdited.
            Case "STARTDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Autorize.StartDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If GetDateFromWEBformat(Value("value"), Usr.Autorize.StartDate) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            End If

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            Case "STOPDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Autorize.StopDate, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If GetDateFromWEBformat(Value("value"), Usr.Autorize.StopDate) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            End If

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                End If
            ' STARTEDDATE and STOPEDDATE are read-only views of StartedDate2 and StopedDate2 on
            ' the Billing object.
            Case "STARTEDDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.StartedDate2, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            Case "STOPEDDATE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.StopedDate2, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' MONEYACCOUNT accepts any posted value under EditClient and logs ClientEdited.
            Case "MONEYACCOUNT"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.MoneyAccount, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else

                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Usr.Billing.MoneyAccount = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                        End If

                    End If
                End If
            ' Returns the GUID of the current tariff. Changes go through SETTARIFF.
            Case "TARIFF"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Tarif.GUID, Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                    End If
                End If
            ' Element 0 of NewOneData is the tariff GUID. The tariff must exist and be linked to
            ' this cashier, or "Tariff not found!" is sent in both cases. ChangeTariffInitiator is
            ' set before SetTarif runs, and element 1 is passed to SetTarif negated.
            Case "SETTARIFF"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim NewOneData As Object() = {0, True}
                        If SBG.CheckPHPkeys(PHPterminl, 1, NewOneData, dict) Then
                            Dim Index = FindTarifIndexFromGUID(NewOneData(0))
                            If Not IsNothing(Index) Then
                                If CIND.LinkedObjects.IndexOf(Index.GUID) < 0 Then
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Tariff not found!")
                                Else
                                    Usr.Billing.ChangeTariffInitiator = CIND.GUID
                                    Usr.Billing.SetTarif(Index.Name, Not NewOneData(1), False, False, False, False, False, False, False, True, False, False)
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                End If

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Tariff not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Under ChangeBallance, NewOneData is filled by CheckPHPkeys and handed to AddCash in
            ' a reordered form. Element 4 is negated before being passed. The cashier info CIND
            ' goes along as the initiator, and the reply is "OK" once AddCash returns.
            Case "ADDCASH"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim NewOneData As Object() = {0, "", False, False, True, True}
                        If SBG.CheckPHPkeys(PHPterminl, 1, NewOneData, dict) Then
                            AddCash(Usr, NewOneData(0), NewOneData(2), NewOneData(3), NewOneData(1), True, CIND, Not NewOneData(4), -1, True, NewOneData(5), Nothing)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Like ADDCASH, but AddDays receives elements 0, 2, 4, 3 and 1 in that order, with
            ' none of them negated.
            Case "ADDDAYS"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim NewOneData As Object() = {0, "", False, False, True}
                        If SBG.CheckPHPkeys(PHPterminl, 1, NewOneData, dict) Then
                            AddDays(Usr, NewOneData(0), NewOneData(2), NewOneData(4), NewOneData(3), True, True, True, NewOneData(1), CIND, False)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Needs ProcessServices and a numeric service id in Value. The id must exist in the
            ' catalogue (FindServiceIndexFromGUID), and the client must not already have a handler
            ' for it, otherwise Already_processed is sent.
            Case "ADDSERVICE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        If IsNothing(Value) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "Service ID not set!")
                        Else
                            If IsNumeric(Value("value")) Then
                                Dim Index = FindServiceIndexFromGUID(CLng(Value("value")))
                                If Not IsNothing(Index) Then
                                    Dim STT = FindServiceHandlerFromGUID(Usr, Index.GUID)
                                    If IsNothing(STT) Then
                                        ProcessServiceEnable(Index, Usr, False, True, InitiatorType.CashierAPI, CIND.GUID, False, 0, False, 0, Nothing)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "The service was activated earlier!")
                                    End If
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Service not found!")
                                End If

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        End If

                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' The inverse of ADDSERVICE: the client must currently hold a handler for the
            ' catalogue service before ProcessServiceDisable is called.
            Case "REMOVESERVICE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        If IsNothing(Value) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "Service ID not set!")
                        Else
                            If IsNumeric(Value("value")) Then
                                Dim Index = FindServiceIndexFromGUID(CLng(Value("value")))
                                If Not IsNothing(Index) Then
                                    Dim STT = FindServiceHandlerFromGUID(Usr, Index.GUID)
                                    If Not IsNothing(STT) Then
                                        ProcessServiceDisable(Index, Usr, False, True, InitiatorType.CashierAPI, CIND.GUID, False, False, False, False)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "The service is not used by the client!")
                                    End If
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Service not found!")
                                End If

                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                            End If
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Assigns Nothing to RealDelayedPayPrevStart, which gives that field its type's
            ' default value. Requires the PromisePayment permission.
            Case "RESETPROMISEDPAYMENTCOUNTER"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Usr.Billing.RealDelayedPayPrevStart = Nothing
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Either EditClient or ChangeBallance suffices. Or evaluates both checks. The action
            ' runs only when the current tariff is flagged Archive.
            Case "RETURNFROMARCHIVE"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.EditClient) Or CIND.CheckPermission(CashierPermission.ChangeBallance) Then

                        If Usr.Billing.Tarif.Archive Then
                            RemoveFromArchive(Usr, False, InitiatorType.CashierAPI, CIND.GUID)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Client not archived!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Runs only when the current tariff is flagged ThisIsBlocker. RemoveFromBlockTarif
            ' receives InitiatorType.Cashier as the initiator type.
            Case "RETURNFROMBLOCKTARIFF"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.EditClient) Or CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        If Usr.Billing.Tarif.ThisIsBlocker Then
                            RemoveFromBlockTarif(Usr, InitiatorType.Cashier, CIND.GUID)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Client is not on a blocking tariff!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Both elements, the amount and a text, are passed to SetCash after CheckPHPkeys
            ' succeeds with the count 2.
            Case "SETCASH"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim NewOneData As Object() = {0, ""}
                        If SBG.CheckPHPkeys(PHPterminl, 2, NewOneData, dict) Then
                            SetCash(Usr, NewOneData(0), True, CIND, NewOneData(1))
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' The tariff GUID in element 0 goes through the same lookup and link test as
            ' SETTARIFF. The action log is written before SetNextTarif is called with the date
            ' from element 1, which defaults to one day from now.
            Case "SETNEXTTARIFF"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim NewOneData As Object() = {0, Now.AddDays(1), True, False}
                        If SBG.CheckPHPkeys(PHPterminl, 2, NewOneData, dict) Then
                            Dim Index = FindTarifIndexFromGUID(NewOneData(0))
                            If Not IsNothing(Index) Then
                                If CIND.LinkedObjects.IndexOf(Index.GUID) < 0 Then
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Tariff not found!")
                                Else
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                    SetNextTarif(Usr, Index, NewOneData(1), False, True, CIND.GUID, InitiatorType.CashierAPI, CIND.GUID, False)
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Tariff not found!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If

            ' Temporary access applies only to clients on an archived tariff. Start requires that
            ' it is not already active.
            Case "STARTTEMPORARYACCESS"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        If Usr.Billing.Tarif.Archive Then
                            If Not IsFriendlyAccess(Usr) Then
                                StartFriendlyAccess(Usr, True, CIND.GUID, InitiatorType.CashierAPI)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Temporary access already actived!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Client not archived!")
                        End If

                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Stop requires the client to be on an archived tariff and temporary access to be
            ' active.
            Case "STOPTEMPORARYACCESS"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        If Usr.Billing.Tarif.Archive Then
                            If IsFriendlyAccess(Usr) Then
                                StopFriendlyAccess(Usr, True, CIND.GUID, InitiatorType.CashierAPI, False)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Temporary access now not actived!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Client not archived!")
                        End If

                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' The promised-payment definition defaults to the tariff's DelayedFee GUID, or 0 when
            ' the tariff has none. A numeric Value overrides it. A non-numeric Value sends
            ' Bad_Number, and Exit Sub then skips both the rest of the branch and Bad_Path.
            Case "STARTPROMISEDPAYMENT"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim LCNF = Usr.Billing.Tarif.DelayedFee
                        Dim LCNFID As Long = 0
                        If Not IsNothing(LCNF) Then LCNFID = LCNF.GUID
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then
                                LCNFID = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                Exit Sub
                            End If
                        End If
                        ' The chosen id must resolve through FindDelayedPayFromGUID before the
                        ' active check runs. The same id is then passed to StartPromisePay.
                        Dim Gobj = FindDelayedPayFromGUID(LCNFID)
                        If Not IsNothing(Gobj) Then
                            If IsPromisedPay(Usr, 0, False, False) Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Promised payment already actived!")
                            Else
                                StartPromisePay(Usr, "*", True, LCNFID, False, False, CIND.GUID, InitiatorType.CashierAPI, 0, False)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            End If

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Promised payment not found!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' StopPromisePay receives a DenyPriority flag taken from an optional numeric Value.
            ' Under VB conversion, 0 becomes False and any other number becomes True.
            Case "STOPPROMISEDPAYMENT"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then

                        Dim DenyPriority = False

                        If Not IsNothing(Value) Then

                            If IsNumeric(Value("value")) Then
                                DenyPriority = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                Exit Sub
                            End If
                        End If


                        If Not IsPromisedPay(Usr, 0, False, False) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Promised payment not actived!")
                        Else
                            StopPromisePay(Usr, DenyPriority, True, CIND.GUID, InitiatorType.CashierAPI, False)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If

                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Reservation start follows the promised-payment pattern: default from the tariff's
            ' Reserving GUID, an optional numeric override, lookup, then an already-active check.
            Case "STARTRESERVATION"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim LreserTarifInfo = Usr.Billing.Tarif.Reserving
                        Dim LreserTarifInfoID As Long = 0
                        If Not IsNothing(LreserTarifInfo) Then LreserTarifInfoID = LreserTarifInfo.GUID

                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then
                                LreserTarifInfoID = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                Exit Sub
                            End If
                        End If

                        Dim Gobj = FindReservationFromGUID(LreserTarifInfoID)


                        If Not IsNothing(Gobj) Then
                            If IsReserving(Usr, 0) Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Line reservation already actived!")
                            Else
                                StartReservation(Usr, LreserTarifInfoID, CIND.GUID, InitiatorType.CashierAPI)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            End If

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Line reservation not found!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' StopReservation runs only while IsReserving reports an active reservation.
            Case "STOPRESERVATION"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else

                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        If Not IsReserving(Usr, 0) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Line reservation not actived!")
                        Else
                            StopReservation(Usr, CIND.GUID, InitiatorType.CashierAPI)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' Turbo start uses the tariff's Turbo GUID unless a numeric Value overrides it. The id
            ' must resolve through FindTurboFromGUID.
            Case "STARTTURBO"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim LTurbo = Usr.Billing.Tarif.Turbo
                        Dim LTurboID As Long = 0
                        If Not IsNothing(LTurbo) Then LTurboID = LTurbo.GUID
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then
                                LTurboID = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."), "")
                                Exit Sub
                            End If
                        End If
                        Dim Gobj = FindTurboFromGUID(LTurboID)

                        If Not IsNothing(Gobj) Then
                            If IsTurbo(Usr, 0) Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Turbo mode already actived!")
                            Else
                                StartTurbo(Usr, "*", LTurboID, CIND.GUID, InitiatorType.CashierAPI, True)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            End If

                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."), "Turbo not found!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If
            ' StopTurbo runs only while IsTurbo reports turbo as active.
            Case "STOPTURBO"
                If BasePathLevel - 1 > CMD_Level Then
                    GoTo Bad_Path
                Else
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        If Not IsTurbo(Usr, 0) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Path.ToArray.MyJoin(".").TrimEnd("."), "Turbo mode not actived!")
                        Else
                            StopTurbo(Usr, CIND.GUID, InitiatorType.CashierAPI, False)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."), CIND.CashierLogin)
                    End If
                End If


            ' Any level-3 key not listed above is answered with Bad_Path.
            Case Else
                GoTo Bad_Path
        End Select
        ' Exit Sub keeps a completed branch from falling through into Bad_Path.
        Exit Sub
Bad_Path:
        ' Every GoTo Bad_Path in the method lands here, including those from nested Selects. It
        ' sends one Bad_Path error tagged with the full joined path.
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."), "Unknown path!")
    End Sub
End Module
End Namespace
