' Applies a single field change to a tariff on request from an API-engine terminal, then answers
' with a WAITER or WAITER_BAD message keyed by the request id in element 1. The command carries
' the tariff GUID in element 2, a settings group in element 3, a field index within that group in
' element 4 and the new value in element 5. Group 3, field 5 is the exception: it reads every
' element from 5 onward. Group and field together pick one assignment; linked objects such as
' scripts, telnet connections, pools, interfaces and services are looked up by GUID before the
' found object's GUID is stored. After any found tariff, tariff fees are rechecked for users, the
' tariff is flagged for sync and NeedToResend_Tarifs is raised; an exception is logged and echoed
' back to the caller.
Imports ZentaLia.Settings
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports Ionic.Zip


Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' MyCommand is the split request: element 1 is the id echoed in every reply, 2 the tariff
    ''' GUID, 3 the group, 4 the field and 5 the value. SBG sends the replies and CIND is the
    ''' cashier whose permission gates the change.
    ''' </summary>
    Friend Sub Service_SET_TARIFF_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' Other connection types and single-element commands return without any reply. Most
            ' fields need at least six elements; a shorter command passes this test, raises on the
            ' index access and is reported by the outer Catch.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' With no cashier attached the request is dropped silently; no WAITER_BAD is sent.
                If Not IsNothing(CIND) Then
                    ' A cashier without ProcessTarifs gets the refusal at the matching Else, built
                    ' from Strings(1125) with the cashier login, and nothing is changed.
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' An unknown GUID answers "Tariff not found!" at the matching Else and
                        ' skips the fee recheck and both refresh flags.
                        Dim CurTarif As TarifInfo = FindTarifIndexFromGUID(MyCommand(2))
                        If Not IsNothing(CurTarif) Then
                            ' Int floors the numeric value of the text, so "1" selects group 1.
                            ' Non-numeric text throws and ends in the outer Catch before anything
                            ' is changed. Group 0 covers caller ID, linked scripts, telnet,
                            ' auto-add and IP ranges.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' -1 turns caller ID off and leaves CallerIDMode
                                            ' untouched. Values 0 to 3 turn it on and store the
                                            ' value as the mode, so "2" gives UseCallerID True and
                                            ' CallerIDMode 2. Any other value only answers
                                            ' "Unknown parameter!".
                                            Select Case Int(MyCommand(5))
                                                Case -1
                                                    CurTarif.UseCallerID = False
                                                    ' WAITER with the request id and True is the success
                                                    ' reply used by every branch; WAITER_BAD with the id
                                                    ' and a message is the failure reply.
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Case 0
                                                    CurTarif.UseCallerID = True
                                                    CurTarif.CallerIDMode = 0
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Case 1
                                                    CurTarif.UseCallerID = True
                                                    CurTarif.CallerIDMode = 1
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Case 2, 3
                                                    CurTarif.UseCallerID = True
                                                    CurTarif.CallerIDMode = CInt(MyCommand(5))
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Case Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                            End Select
                                        Case 1
                                            ' CBool accepts "True"/"False" and numeric text, where
                                            ' any non-zero number means True: "1" gives True and
                                            ' "0" gives False. Other text throws to the outer
                                            ' Catch.
                                            CurTarif.UseScript = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 2
                                            ' The text is converted to Long implicitly, so
                                            ' non-numeric input throws. A positive value must
                                            ' match an existing script, and the GUID is taken from
                                            ' the found object. Zero or a negative value unlinks
                                            ' by storing 0. For example, "0" clears the link,
                                            ' while "15" with no script 15 answers "Script not
                                            ' found!" and keeps the old link.
                                            Dim ScriptGUID As Long = MyCommand(5)
                                            If ScriptGUID > 0 Then
                                                Dim ScriptIND As ScriptInfo = FindScriptFromGUID2(MyCommand(5))
                                                If Not IsNothing(ScriptIND) Then
                                                    CurTarif.LinkedOnScriptGUID = ScriptIND.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.LinkedOnScriptGUID = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case 3
                                            ' Same rules as the on-script link above, applied to
                                            ' the off-script link: positive values must resolve to
                                            ' a script, anything else stores 0.
                                            Dim ScriptGUID As Long = MyCommand(5)
                                            If ScriptGUID > 0 Then
                                                Dim ScriptIND As ScriptInfo = FindScriptFromGUID2(MyCommand(5))
                                                If Not IsNothing(ScriptIND) Then
                                                    CurTarif.LinkedOffScriptGUID = ScriptIND.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.LinkedOffScriptGUID = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case 4
                                            ' Only the flag is stored here; the telnet connection
                                            ' itself is chosen by field 5 of this group.
                                            CurTarif.UseTelnet = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 5
                                            ' A positive 77777777777 is stored as given without
                                            ' any lookup. Other positive values must match a
                                            ' telnet connection from FindTelnetIndexFromGUID2,
                                            ' whose GUID is stored. Zero or negative clears to 0.
                                            ' The not-found reply reuses the "Script not found!"
                                            ' text.
                                            Dim ScriptGUID As Long = MyCommand(5)
                                            If ScriptGUID > 0 Then
                                                If ScriptGUID = 77777777777 Then
                                                    CurTarif.TelnetConnection = 77777777777
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    Dim SSHIND As TelnetConnectionInfo = FindTelnetIndexFromGUID2(MyCommand(5))
                                                    If Not IsNothing(SSHIND) Then
                                                        CurTarif.TelnetConnection = SSHIND.GUID
                                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                    Else
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"}, False)
                                                    End If
                                                End If
                                            Else
                                                CurTarif.TelnetConnection = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case 6
                                            ' The on-command text is stored verbatim, with no
                                            ' parsing or validation; the off-command text in field
                                            ' 7 is handled the same way.
                                            CurTarif.TelnetOnCommands = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 7
                                            CurTarif.TelnetOffCommands = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 8
                                            ' Only the flag is stored; the ranges it works with
                                            ' are edited through fields 9 and 10.
                                            CurTarif.AutoAddClients = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 9
                                            Dim NewSepIPRanges() As String = Split(MyCommand(5), "||")
                                            Dim NeWIPRangeIND As New IPRange(NewSepIPRanges(0), NewSepIPRanges(1), 0)
                                            CurTarif.AutoAddRanges.Add(NeWIPRangeIND)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), NeWIPRangeIND.GUID}, False)
                                        Case 10
                                            ' The lookup gets CurTarif, so only a range belonging
                                            ' to this tariff can be removed; the found object is
                                            ' then removed by reference.
                                            Dim NeWIPRangeIND As IPRange = FindIPRangeFromGUID(MyCommand(5), CurTarif)
                                            If Not IsNothing(NeWIPRangeIND) Then
                                                CurTarif.AutoAddRanges.Remove(NeWIPRangeIND)
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"}, False)
                                            End If
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                    End Select
                                Case 1

                                    ' Group 1 holds the name, costs and billing options.
                                    ' Trigger_TariffEdited runs after every outcome of this group,
                                    ' including a rejected name and an unknown field.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' Uniqueness ignores case because both sides are
                                            ' upper-cased. Renaming to "basic" while another
                                            ' tariff is called "Basic" fails, and the message
                                            ' quotes the other tariff's stored name "Basic". This
                                            ' tariff is skipped by GUID, so keeping its own name
                                            ' or changing only its casing passes.
                                            Dim NewNameUP As String = MyCommand(5).ToUpper
                                            For i As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                                                If MyParams.Tarifs(i).GUID <> CurTarif.GUID Then
                                                    If MyParams.Tarifs(i).NameUP = NewNameUP Then
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Tariff with name '{0}' already exist!", MyParams.Tarifs(i).Name)}, False)
                                                        ' Exit Select leaves the inner Select Case, not the
                                                        ' For loop alone. No success reply is sent and the
                                                        ' name stays unchanged, yet Trigger_TariffEdited and
                                                        ' the fee recheck below still run.
                                                        Exit Select
                                                    End If
                                                End If
                                            Next
                                            ' An empty value is never stored, but the success
                                            ' reply still follows, so it is acknowledged as a
                                            ' no-op. An exception is when another tariff already
                                            ' has an empty upper-cased name: the loop above then
                                            ' rejects it.
                                            If MyCommand(5).Length > 0 Then
                                                CurTarif.Name = MyCommand(5)
                                            End If
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 1
                                            ' BadDecimalSeparator is swapped for
                                            ' GoodDecimalSeparator before CSng parses the text, so
                                            ' input written with either separator yields the same
                                            ' number. The same swap precedes the other Single and
                                            ' Decimal fields below.
                                            CurTarif.DayCost = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 2
                                            CurTarif.PortPay = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 3
                                            CurTarif.TrafficCost = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 4
                                            CurTarif.TrafficCostOut = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 5
                                            CurTarif.Credit = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 6
                                            CurTarif.CreditSpeedProz = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 7
                                            ' CInt rounds numeric text to the nearest integer and
                                            ' throws on anything else; the integer and type fields
                                            ' below are stored without a range check.
                                            CurTarif.CreditSpeedType = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 8
                                            CurTarif.PayTime = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 9
                                            CurTarif.DayOrMonthCost = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 10
                                            ' A negative period is replaced with DateToDate before
                                            ' the reply. "-1" stores DateToDate, while "0" or "2"
                                            ' are kept as sent.
                                            CurTarif.DayOrMonth2 = CInt(MyCommand(5))
                                            If CurTarif.DayOrMonth2 < 0 Then
                                                CurTarif.DayOrMonth2 = TarifInfo.TariffPaymentPerion.DateToDate
                                            End If
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 11
                                            CurTarif.TarifFeeDate = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 12
                                            CurTarif.PayIfActive = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 13
                                            CurTarif.MinTrafficSize = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 14
                                            CurTarif.PartPay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 15
                                            CurTarif.PayIfStoped = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 16
                                            CurTarif.BlockIfNoMoneyToPay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 17
                                            CurTarif.AfterChangeTarifUseRecalculate = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                                        Case 18
                                            CurTarif.AlwaysFullPay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 19
                                            ' The boolean picks between the two fee-time modes:
                                            ' True selects SelectTime, which is the mode field
                                            ' 20's FeeTime goes with, and False restores
                                            ' ModeDefault.
                                            If CBool(MyCommand(5)) Then
                                                CurTarif.TarifFeeTime = TarifInfo.TarifFeeTimeType.SelectTime
                                            Else
                                                CurTarif.TarifFeeTime = TarifInfo.TarifFeeTimeType.ModeDefault
                                            End If
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 20
                                            ' FeeTime is assigned from the raw text, without the
                                            ' separator swap or an explicit conversion.
                                            CurTarif.FeeTime = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 21
                                            CurTarif.AccessWhenBlockedType = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 22
                                            CurTarif.AccessWhenBlockedSpeedPercent = CSng(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 23
                                            CurTarif.FreeTraffic = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 24
                                            CurTarif.PeriodLen = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 25
                                            CurTarif.AfterBlockMonthPaymentNeeded = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 26
                                            CurTarif.PartPayType = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 27
                                            CurTarif.PartPayAfterDays = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 28
                                            CurTarif.UseBlockTariff = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 29
                                            ' The parent name is stored verbatim and not checked
                                            ' against anything.
                                            CurTarif.SimpleQueueParent = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 30
                                            CurTarif.PortFeeMaxDays = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 31
                                            CurTarif.PayIfstopedDays = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 32
                                            CurTarif.PayIfStopedType = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 33
                                            CurTarif.FreeTime = CLng(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 34
                                            CurTarif.Note = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 35
                                            CurTarif.FeeAfterNpays = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 36
                                            CurTarif.AfterEndTarifUseRecalculate = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                    End Select

                                    ' The edit trigger runs once per group-1 request, after the
                                    ' inner Select, whatever branch was taken.
                                    Trigger_TariffEdited(CurTarif)

                                Case 2
                                    ' Group 2 holds the default balance and a few traffic and
                                    ' blocking flags.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' CDec keeps the balance as Decimal rather than
                                            ' Single, after the same separator swap.
                                            CurTarif.DefaultBallance = CDec(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 1
                                            ' The mapping is inverted: "0" stores True and any
                                            ' other integer stores False, so "1" gives False.
                                            If CInt(MyCommand(5)) = 0 Then
                                                CurTarif.DefaultBallanceOption = True
                                            Else
                                                CurTarif.DefaultBallanceOption = False
                                            End If
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 2
                                            CurTarif.BlockWithoutAgent = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 3
                                            CurTarif.InputTrafWithOutput = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 4
                                            CurTarif.UseTimePay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                    End Select
                                Case 3

                                    ' Group 3 holds tariff-change options, including the list of
                                    ' tariffs this one may be changed to.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            CurTarif.ChangeTarifCost = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 1
                                            CurTarif.ChangeTarifTerms2 = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 2
                                            CurTarif.GetoutAfterPeriod = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 3
                                            CurTarif.ResetTrafficAfterSetTarif = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 4
                                            CurTarif.RefreshIP = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 5
                                            ' The list is cleared before reading, so the elements
                                            ' fully replace the old set, and an empty tail leaves
                                            ' it empty and still succeeds. Each element from 5 on
                                            ' is tried: non-numeric text and this tariff's own
                                            ' GUID are skipped silently, and existing tariffs are
                                            ' added. The fixed values 12211221122112 and
                                            ' 777777777777 are added without lookup, and anything
                                            ' else sets NotFound. For example, "8","x","42", with
                                            ' 8 existing and 42 unknown, leaves {8} and answers
                                            ' "Tariff not found!".
                                            CurTarif.TarifsToChange.Clear()
                                            Dim NotFound As Boolean = False
                                            For i As Integer = 5 To MyCommand.Length - 1
                                                If IsNumeric(MyCommand(i)) Then
                                                    Dim UserGUID As Long = MyCommand(i)
                                                    If UserGUID <> CurTarif.GUID Then
                                                        Dim UserIndex As TarifInfo = Nothing
                                                        UserIndex = FindTarifIndexFromGUID(UserGUID)
                                                        If Not IsNothing(UserIndex) Then
                                                            ' Duplicates are not filtered, so the same GUID sent
                                                            ' twice is stored twice.
                                                            CurTarif.TarifsToChange.Add(UserGUID)
                                                        Else
                                                            If UserGUID = 12211221122112L Or UserGUID = 777777777777L Then
                                                                CurTarif.TarifsToChange.Add(UserGUID)
                                                            Else
                                                                NotFound = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            If Not NotFound Then
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                                            End If
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                    End Select
                                Case 4
                                    ' Group 4 holds the description, contract prefix, MAC and
                                    ' gateway flags, DHCP pools, PPP profiles, interfaces and
                                    ' information text.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            CurTarif.TarifDescr = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 1
                                            CurTarif.ContractPreffix = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 2
                                            CurTarif.MakeStaticMACOnly = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 3
                                            CurTarif.NoWriteGetway = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 4
                                            ' Only exactly 0 clears the pool link. Any other
                                            ' value, negative ones included, goes to the lookup,
                                            ' so a value is kept only if a pool with that GUID
                                            ' exists. The stored GUID comes from the found pool.
                                            Dim ScriptGUID As Long = MyCommand(5)
                                            If ScriptGUID = 0 Then
                                                CurTarif.LinkedPoolGUID = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                Dim PoolIND As DHCPpool = FindDHCPPoolIndexFromGUID2(ScriptGUID)
                                                If Not IsNothing(PoolIND) Then
                                                    CurTarif.LinkedPoolGUID = PoolIND.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Pool not found!"}, False)
                                                End If
                                            End If
                                        Case 5
                                            ' Same rules as the first pool, applied to the second
                                            ' pool link.
                                            Dim ScriptGUID As Long = MyCommand(5)
                                            If ScriptGUID = 0 Then
                                                CurTarif.LinkedPoolGUID2 = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                Dim PoolIND As DHCPpool = FindDHCPPoolIndexFromGUID2(ScriptGUID)
                                                If Not IsNothing(PoolIND) Then
                                                    CurTarif.LinkedPoolGUID2 = PoolIND.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Pool not found!"}, False)
                                                End If
                                            End If
                                        Case 6
                                            ' An empty value clears the profile without any
                                            ' lookup. Otherwise the value must equal one of the
                                            ' profile names collected below.
                                            If MyCommand(5).Length > 0 Then
                                                ' This collects distinct non-empty profile names
                                                ' across all ConnectParams entries. List.IndexOf
                                                ' uses ordinal string equality, so "Default" does
                                                ' not match "default". For example, entries with
                                                ' profiles {"a",""} and {"a","b"} yield {"a","b"}.
                                                Dim PPPList As New List(Of String)
                                                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each PPPProfile As String In MyParams.ConnectParams(i).PPPprofiles.ToArray
                                                        If PPPProfile.Length > 0 Then
                                                            If PPPList.IndexOf(PPPProfile) < 0 Then
                                                                PPPList.Add(PPPProfile)
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                                If PPPList.IndexOf(MyCommand(5)) > -1 Then
                                                    CurTarif.PPPprofile = MyCommand(5)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.PPPprofile = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case 7
                                            ' The same profile collection and matching rules as
                                            ' field 6 apply, but to the second profile.
                                            If MyCommand(5).Length > 0 Then
                                                Dim PPPList As New List(Of String)
                                                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each PPPProfile As String In MyParams.ConnectParams(i).PPPprofiles.ToArray
                                                        If PPPProfile.Length > 0 Then
                                                            If PPPList.IndexOf(PPPProfile) < 0 Then
                                                                PPPList.Add(PPPProfile)
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                                If PPPList.IndexOf(MyCommand(5)) > -1 Then
                                                    CurTarif.PPPprofile2 = MyCommand(5)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.PPPprofile2 = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case 8
                                            ' The value is the GUID of an InterfaceBallanceInfo
                                            ' entry in any ConnectParams, and the entry's
                                            ' InterfaceName is stored, not the GUID. The search
                                            ' runs from the last ConnectParams down, and the first
                                            ' match wins. GoTo skips the not-found reply. A value
                                            ' of 0 clears the interface.
                                            Dim UserGUID As Long = CLng(MyCommand(5))
                                            If UserGUID = 0 Then
                                                CurTarif.DefInterface = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            Else
                                                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each User As InterfaceBallanceInfo In MyParams.ConnectParams(i).InterfaceBallance
                                                        If User.GUID = UserGUID Then
                                                            CurTarif.DefInterface = User.InterfaceName
                                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                            GoTo IGDFGDF956473
                                                        End If
                                                    Next
                                                Next
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"}, False)
                                            End If
IGDFGDF956473:
                                        Case 9
                                            ' Same search as field 8 for OutInterface2: 0 clears
                                            ' it, and otherwise the first entry with a matching
                                            ' GUID supplies the interface name.
                                            Dim UserGUID As Long = CLng(MyCommand(5))
                                            If UserGUID = 0 Then
                                                CurTarif.OutInterface2 = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                GoTo IGDFGDF956473
                                            Else
                                                For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each User As InterfaceBallanceInfo In MyParams.ConnectParams(i).InterfaceBallance
                                                        If User.GUID = UserGUID Then
                                                            CurTarif.OutInterface2 = User.InterfaceName
                                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                            ' The jump lands on the label after the not-found
                                                            ' reply, so a match sends only the success reply.
                                                            GoTo IGDFGDF954786
                                                        End If
                                                    Next
                                                Next
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"}, False)
IGDFGDF954786:
                                            End If
                                        Case 10
                                            ' Free text stored verbatim.
                                            CurTarif.Information = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                    End Select
                                Case 5
                                    ' Group 5 holds reserving, turbo, delayed fee, grouping and
                                    ' friendly access. Fields 3 and 4 have no case and fall to
                                    ' "Unknown parameter!".
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            CurTarif.ReservingEnabled = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 1
                                            CurTarif.TurboEnabled = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 2
                                            CurTarif.DelayedFeeEnabled = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 5
                                            CurTarif.GroupOnBallance = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 6
                                            ' A positive value must resolve to a reservation
                                            ' service, whose GUID is stored. Zero or negative
                                            ' clears the link to 0. Turbo and delayed fee below
                                            ' follow the same pattern.
                                            If CLng(MyCommand(5)) > 0 Then
                                                Dim GUIDIND As ReservingInfo = FindReservationFromGUID(MyCommand(5))
                                                If Not IsNothing(GUIDIND) Then
                                                    CurTarif.LinkedReservation = GUIDIND.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Reserving service not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.LinkedReservation = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case 7
                                            If CLng(MyCommand(5)) > 0 Then
                                                ' A missing turbo service answers WAITER_BAD and
                                                ' leaves the previous link in place.
                                                Dim GUIDIND As TurboInfo = FindTurboFromGUID(MyCommand(5))
                                                If Not IsNothing(GUIDIND) Then
                                                    CurTarif.LinkedTurbo = GUIDIND.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Turbo service not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.LinkedTurbo = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case 8
                                            If CLng(MyCommand(5)) > 0 Then
                                                ' The delayed-fee link is cleared with 0, like the
                                                ' reservation and turbo links.
                                                Dim GUIDIND As DelayedFeeInfo = FindDelayedPayFromGUID(MyCommand(5))
                                                If Not IsNothing(GUIDIND) Then
                                                    CurTarif.LinkedDelayedPay = GUIDIND.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Promised payment service not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.LinkedDelayedPay = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If

                                        Case 9
                                            CurTarif.UseFriendlyAccess = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                        Case 10
                                            ' Fields 10 and 11 change nothing and reply WAITER
                                            ' with False rather than True, so the caller can tell
                                            ' they were not applied.
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False}, False)
                                        Case 11
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False}, False)

                                        Case 12
                                            ' A positive value must match a custom service. On
                                            ' success the GUID is stored and _CurFrienlyAccess is
                                            ' set to Nothing together with it. Zero or negative
                                            ' stores -1, not 0 as the other links use. The
                                            ' not-found reply reuses the promised-payment text.
                                            If CLng(MyCommand(5)) > 0 Then
                                                Dim GUIDIND As CustomServiceInfo = FindServiceIndexFromGUID(MyCommand(5))
                                                If Not IsNothing(GUIDIND) Then
                                                    CurTarif.LinkedFriendlyAccess = GUIDIND.GUID
                                                    CurTarif._CurFrienlyAccess = Nothing
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Promised payment service not found!"}, False)
                                                End If
                                            Else
                                                CurTarif.LinkedFriendlyAccess = -1
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                            End If
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                    End Select
                                Case Else
                                    ' An unknown group still reaches the fee recheck and refresh
                                    ' flags below, since they follow this Select.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                            End Select

                            ' This block runs after every branch above that did not throw,
                            ' including rejected or unknown fields. Its own Try means a failure
                            ' here is logged without a reply to the client, and NeedToSync is
                            ' skipped, while NeedToResend_Tarifs is still set.
                            Try

                                ' This walks every user, not only users of CurTarif. For each user
                                ' it locks that user's tariff user list and rechecks fees for
                                ' every user on it. A tariff with three users in UsersArray
                                ' therefore has each of them checked three times, nine calls in
                                ' all.
                                For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                    Dim UserIND As User = UsersArray(i)

                                    SyncLock UserIND.Billing.Tarif.UsersFromTarif
                                        For u As Integer = UserIND.Billing.Tarif.UsersFromTarif.Count - 1 To 0 Step -1
                                            Dim FeeCalculateArray As New List(Of DateTime)
                                            Dim PayArray As New List(Of DateTime)

                                            ' The fee check gets the user's last-month days with a
                                            ' negative balance followed by those with a positive
                                            ' balance. PayArray is passed empty.
                                            FeeCalculateArray.AddRange(UserIND.Billing.Tarif.UsersFromTarif(u).Billing.DaysInLastMonthWithNegativeBallance2)
                                            FeeCalculateArray.AddRange(UserIND.Billing.Tarif.UsersFromTarif(u).Billing.DaysInLastMonthWithPositiveBallance2)

                                            BG_Fee.CheckTariffFeeExist(UserIND.Billing.Tarif.UsersFromTarif(u), FeeCalculateArray, PayArray, False, False, DateTime.MinValue, Nothing, False, False)
                                        Next
                                    End SyncLock
                                Next

                                ' The sync flag is set only when the whole recheck completes
                                ' without an exception.
                                CurTarif.NeedToSync = True

                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try

                            ' The shared flag is raised after any found tariff, even when the
                            ' field was rejected, as long as nothing escaped the inner Try.
                            NeedToResend_Tarifs = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Conversion failures such as CInt("abc"), commands that are too short and failing
            ' lookups all land here. Any assignment made before the throw stays, while the fee
            ' recheck, NeedToSync and NeedToResend_Tarifs are skipped.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' The reply joins the exception message and stack trace with NewLineConst. It is
                ' sent only to API-engine connections, matching the entry condition.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
            End If
        End Try
    End Sub


End Module
End Namespace
