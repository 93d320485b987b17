' Handles an API request that changes one setting of an existing tariff and answers the caller
' with the outcome. The request is a string array: a request ID that is echoed in every reply, the
' tariff GUID, a group number, a field number within that group, and the value, which for one
' field spans several parts. The handler first checks the connection type and the cashier's
' permission, then looks up the tariff. The group and field numbers choose which property is
' written, and linked objects are resolved through FindIndexCore before their GUID is stored. Each
' outcome is answered through the ServiceBG instance, and once the tariff is found its users' fees
' are re-checked and resend flags are raised.
Imports MikroBILL.Classes_Base.DHCPClass
Imports MikroBILL.Settings

Imports System.Data.Common

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Every reply goes through SBG.Send with MyCommand(1) first, so the client can pair it with
    ''' its request. WAITER carries a result, usually True, and WAITER_BAD carries a text message.
    ''' Request parts are converted implicitly or with Int, CInt, CLng, CSng or CBool. Text that
    ''' does not convert throws and is answered from the outer Catch instead of a per-field message.
    ''' </summary>
    Friend Sub Service_SET_TARIFF_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        ' Any exception below is logged and, for API_Engine connections, answered with its message
        ' and stack trace. This includes an index out of range when the array stops before index
        ' 5, or a failed conversion.
        Try
            ' The length test only guarantees index 1, which every reply needs; the deeper indexes
            ' are read without further length checks. And is not short-circuiting, so both
            ' conditions are always evaluated. Requests from any other connection type get no
            ' reply at all.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' Without cashier info the request is dropped with no reply.
                If IsNothing(CIND) = False Then
                    ' A cashier without ProcessTarifs permission gets a WAITER_BAD built from
                    ' localized string 1125 formatted with the cashier's login.
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                        '0 'SYS_COMMAND'	
                        '1 ID	
                        '2 Tariff guid	
                        '3 PARAM ID	
                        '4 COMMAND	
                        '5 DATA
                        Dim ChangedTarif As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(CLng(MyCommand(2)))
                        ' CLng on index 2 throws for non-numeric text, and that case is answered
                        ' from the outer Catch. A Nothing result means no tariff has that GUID.
                        ' That case sends "Tariff not found!" and skips the fee re-check and the
                        ' resend flag at the end.
                        If IsNothing(ChangedTarif) = False Then
                            ' Int floors the numeric value of the text, so "3" and "3.9" both
                            ' select group 3. Non-numeric text throws. The same applies to every
                            ' field selector on index 4 below.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    ' Group 0 holds the caller ID, script links, telnet settings
                                    ' and automatic client adding.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' The value is a caller ID setting. -1 switches
                                            ' UseCallerID off and leaves CallerIDMode as it was. 0
                                            ' to 3 switch it on and store that number as the mode.
                                            ' Any other number is refused and nothing changes.
                                            Select Case Int(MyCommand(5))
                                                Case -1
                                                    ChangedTarif.UseCallerID = False
                                                    ' A success reply carries True with the request ID,
                                                    ' and the same pattern ends most branches below.
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Case 0
                                                    ChangedTarif.UseCallerID = True
                                                    ChangedTarif.CallerIDMode = 0
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Case 1
                                                    ChangedTarif.UseCallerID = True
                                                    ChangedTarif.CallerIDMode = 1
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                ' For 2 and 3 the mode is taken by converting the
                                                ' text again with CInt. That gives the same number
                                                ' the Select matched, so "3" stores mode 3.
                                                Case 2, 3
                                                    ChangedTarif.UseCallerID = True
                                                    ChangedTarif.CallerIDMode = CInt(MyCommand(5))
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Case Else
                                                    ' An out-of-range value such as 4 or -2 leaves both
                                                    ' caller ID properties untouched.
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                            End Select
                                        Case 1
                                            ' CBool accepts "True" and "False" as well as numeric
                                            ' text, where 0 gives False and any other number gives
                                            ' True. The other boolean fields below convert the
                                            ' same way.
                                            ChangedTarif.UseScript = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 2
                                            ' The text converts implicitly to a Long. A value of
                                            ' zero or below unlinks the script instead of looking
                                            ' one up, so "0" and "-5" both clear the link.
                                            Dim ScriptGUID As Long = MyCommand(5)
                                            If ScriptGUID > 0 Then
                                                ' The stored GUID is read back from the found script
                                                ' rather than from the request text, so only GUIDs
                                                ' the lookup resolves are ever stored.
                                                Dim FindedScript As ScriptInfo = FindIndexCore.FindScriptFromGUID2(CLng(MyCommand(5)))
                                                If IsNothing(FindedScript) = False Then
                                                    ChangedTarif.LinkedOnScriptGUID = FindedScript.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    ' When no script matches, the tariff keeps its
                                                    ' previous link.
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"})
                                                End If
                                            Else
                                                ' Zero is the stored value meaning no script is
                                                ' linked.
                                                ChangedTarif.LinkedOnScriptGUID = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        ' Same rules as field 2, but the result goes to
                                        ' LinkedOffScriptGUID.
                                        Case 3
                                            Dim SciptGUID As Long = MyCommand(5)
                                            If SciptGUID > 0 Then
                                                Dim FindedScript As ScriptInfo = FindIndexCore.FindScriptFromGUID2(CLng(MyCommand(5)))
                                                If IsNothing(FindedScript) = False Then
                                                    ChangedTarif.LinkedOffScriptGUID = FindedScript.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"})
                                                End If
                                            Else
                                                ChangedTarif.LinkedOffScriptGUID = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case 4
                                            ' UseTelnet only toggles the flag; the connection
                                            ' itself is chosen with field 5.
                                            ChangedTarif.UseTelnet = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 5
                                            ' A positive value is either the fixed number
                                            ' 77777777777, stored with no lookup, or a GUID that
                                            ' must match a known telnet connection. Zero or below
                                            ' clears the link.
                                            Dim TelnetGUID As Long = MyCommand(5)
                                            If TelnetGUID > 0 Then
                                                If TelnetGUID = 77777777777 Then
                                                    ChangedTarif.TelnetConnection = 77777777777
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    ' The lookup result's own GUID is stored, the same
                                                    ' way as for script links.
                                                    Dim FindedConnection As TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(CLng(MyCommand(5)))
                                                    If IsNothing(FindedConnection) = False Then
                                                        ChangedTarif.TelnetConnection = FindedConnection.GUID
                                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                    Else
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Script not found!"})
                                                    End If
                                                End If
                                            Else
                                                ' Clearing stores 0, the same empty value used for
                                                ' the script links.
                                                ChangedTarif.TelnetConnection = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case 6
                                            ' The command text is stored exactly as sent; field 7
                                            ' below does the same for the off commands.
                                            ChangedTarif.TelnetOnCommands = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 7
                                            ChangedTarif.TelnetOffCommands = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 8
                                            ' This flag only switches automatic adding on or off;
                                            ' the address ranges it uses are managed with fields 9
                                            ' and 10.
                                            ChangedTarif.AutoAddClients = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 9
                                            Dim ClientsFromToIP() As String = Split(MyCommand(5), "||")
                                            ' IPRange receives the two address strings as given;
                                            ' how they are parsed is left to that class.
                                            Dim ImportIPRange As New IPRange(ClientsFromToIP(0), ClientsFromToIP(1))
                                            ChangedTarif.AutoAddRanges.Add(ImportIPRange)
                                            ' This reply carries the new range's GUID instead of
                                            ' True, so the client can name that range later when
                                            ' removing it with field 10.
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), ImportIPRange.GUID})
                                        Case 10
                                            ' The lookup receives ChangedTarif along with the
                                            ' GUID, and a found range is then removed from this
                                            ' tariff's AutoAddRanges.
                                            Dim RangeGUID As Long = MyCommand(5)
                                            Dim FindedIPRange As IPRange = FindIndexCore.FindIPRangeFromGUID(RangeGUID, ChangedTarif)
                                            If IsNothing(FindedIPRange) = False Then
                                                ChangedTarif.AutoAddRanges.Remove(FindedIPRange)
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            Else
                                                ' An unknown range GUID leaves AutoAddRanges
                                                ' unchanged.
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "IP range not found!"})
                                            End If
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                ' Group 1 holds the name, costs and fee timing. It is the only
                                ' group whose Select is followed by a call to
                                ' Trigger_TariffEdited.
                                Case 1
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' Names are compared in upper case on both sides, so
                                            ' the check ignores case. Renaming to "basic" fails if
                                            ' another tariff is named "Basic".
                                            Dim NewNameUP As String = MyCommand(5).ToUpper
                                            For ai = MyParams.Tarifs.Count - 1 To 0 Step -1
                                                ' The tariff being renamed is skipped, so changing
                                                ' only the case of its own name passes the check.
                                                If MyParams.Tarifs(ai).GUID = ChangedTarif.GUID Then Continue For
                                                ' The loop compares NameUP of every other tariff.
                                                ' The first match found, counting down from the end
                                                ' of MyParams.Tarifs, supplies the name quoted in
                                                ' the error.
                                                If MyParams.Tarifs(ai).NameUP = NewNameUP Then
                                                    ' The message quotes the other tariff's stored Name
                                                    ' in its original case, not the upper-case form used
                                                    ' for comparing.
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Tariff with name '{0}' already exist!", MyParams.Tarifs(ai).Name)})
                                                    ' The jump passes both the assignment and the
                                                    ' success reply, so the duplicate error is the only
                                                    ' answer sent.
                                                    GoTo SkipNewName
                                                End If
                                            Next
                                            ' Empty text leaves the old name in place but still
                                            ' reports success. The duplicate loop above has
                                            ' already run for the empty name, so it can still be
                                            ' refused if another tariff has an empty NameUP.
                                            If MyCommand(5).Length > 0 Then ChangedTarif.Name = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
SkipNewName:
                                        Case 1
                                            ' BadDecimalSeparator is swapped for
                                            ' GoodDecimalSeparator before the text is assigned and
                                            ' implicitly converted to the property's type. Text
                                            ' written with the other separator therefore reaches
                                            ' the conversion in the form it expects. Every Replace
                                            ' call in this handler follows the same pattern.
                                            ChangedTarif.DayCost = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 2
                                            ChangedTarif.PortPay = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 3
                                            ' Same separator swap as above, for the incoming
                                            ' traffic cost; field 4 does the same for
                                            ' TrafficCostOut.
                                            ChangedTarif.TrafficCost = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 4
                                            ChangedTarif.TrafficCostOut = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 5
                                            ' The credit amount uses the same separator swap;
                                            ' field 6 applies it to CreditSpeedProz.
                                            ChangedTarif.Credit = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 6
                                            ChangedTarif.CreditSpeedProz = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 7
                                            ' CInt rounds, whereas the Int used for selectors
                                            ' floors. For example, "1.6" stores 2 here but would
                                            ' select case 1 there. Halves round to the nearest
                                            ' even number, so "2.5" gives 2.
                                            ChangedTarif.CreditSpeedType = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 8
                                            ' PayTime takes the rounded integer with no range
                                            ' check; fields 9 and 11 are stored the same way.
                                            ChangedTarif.PayTime = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 9
                                            ' Any integer is accepted here; only field 10 below
                                            ' adjusts what it stores.
                                            ChangedTarif.DayOrMonthCost = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 10
                                            ChangedTarif.DayOrMonth2 = CInt(MyCommand(5))
                                            ' A negative number is replaced with DateToDate, so
                                            ' "-1" ends up stored as DateToDate. Zero and positive
                                            ' values are kept as sent.
                                            If ChangedTarif.DayOrMonth2 < 0 Then ChangedTarif.DayOrMonth2 = TarifInfo.TariffPaymentPerion.DateToDate
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 11
                                            ' TarifFeeDate is stored as the rounded integer with
                                            ' no range check.
                                            ChangedTarif.TarifFeeDate = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 12
                                            ' Fields 12 to 18 are plain boolean switches converted
                                            ' with CBool.
                                            ChangedTarif.PayIfActive = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 13
                                            ' MinTrafficSize uses the same separator swap as the
                                            ' other decimal fields.
                                            ChangedTarif.MinTrafficSize = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 14
                                            ChangedTarif.PartPay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 15
                                            ChangedTarif.PayIfStoped = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 16
                                            ChangedTarif.BlockIfNoMoneyToPay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 17
                                            ChangedTarif.AfterChangeTarifUseRecalculate = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 18
                                            ChangedTarif.AlwaysFullPay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 19
                                            ' The boolean chooses between two TarifFeeTimeType
                                            ' values: True gives SelectTime and False gives
                                            ' ModeDefault.
                                            If CBool(MyCommand(5)) = True Then
                                                ChangedTarif.TarifFeeTime = TarifInfo.TarifFeeTimeType.SelectTime
                                            Else
                                                ChangedTarif.TarifFeeTime = TarifInfo.TarifFeeTimeType.ModeDefault
                                            End If
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 20
                                            ' FeeTime is assigned straight from the text with no
                                            ' separator swap. Its conversion is the implicit one
                                            ' for the property's type.
                                            ChangedTarif.FeeTime = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 21
                                            ' AccessWhenBlockedType is also assigned straight from
                                            ' the text with no explicit conversion.
                                            ChangedTarif.AccessWhenBlockedType = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 22
                                            ' CSng converts without the separator swap the other
                                            ' decimal fields get, so the text must already use the
                                            ' separator CSng expects.
                                            ChangedTarif.AccessWhenBlockedSpeedPercent = CSng(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 23
                                            ' FreeTraffic and PeriodLen use the same separator
                                            ' swap as the cost fields.
                                            ChangedTarif.FreeTraffic = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 24
                                            ChangedTarif.PeriodLen = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 25
                                            ' A plain boolean switch converted with CBool.
                                            ChangedTarif.AfterBlockMonthPaymentNeeded = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 26
                                            ' PartPayType takes the rounded integer from CInt.
                                            ChangedTarif.PartPayType = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 27
                                            ' Fields 27 to 33 assign the text directly, and the
                                            ' only conversion applied is the implicit one for each
                                            ' property's type.
                                            ChangedTarif.PartPayAfterDays = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 28
                                            ChangedTarif.UseBlockTariff = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 29
                                            ChangedTarif.SimpleQueueParent = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 30
                                            ChangedTarif.PortFeeMaxDays = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 31
                                            ChangedTarif.PayIfstopedDays = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 32
                                            ChangedTarif.PayIfStopedType = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 33
                                            ChangedTarif.FreeTime = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 34
                                            ' The note is stored verbatim, with no length limit in
                                            ' this code.
                                            ChangedTarif.Note = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 35
                                            ' FeeAfterNpays takes the rounded integer from CInt.
                                            ChangedTarif.FeeAfterNpays = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 36
                                            ' A plain boolean switch converted with CBool.
                                            ChangedTarif.AfterEndTarifUseRecalculate = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 37
                                            ' NoPayAtTheEnd uses the separator swap like the other
                                            ' decimal fields.
                                            ChangedTarif.NoPayAtTheEnd = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case Else
                                            ' Unlike the other groups, an unknown field here is
                                            ' still followed by the Trigger_TariffEdited call.
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                    ' This call runs after every group 1 request, including a
                                    ' refused duplicate name and an unknown field.
                                    Trigger_TariffEdited(ChangedTarif)
                                Case 2
                                    ' Group 2 holds the default balance and a few switches.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' The default balance gets the separator swap before
                                            ' assignment.
                                            ChangedTarif.DefaultBallance = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 1
                                            ' The mapping is inverted. "0" sets
                                            ' DefaultBallanceOption to True, and any other integer
                                            ' such as "1" or "2" sets it to False.
                                            If CInt(MyCommand(5)) = 0 Then
                                                ChangedTarif.DefaultBallanceOption = True
                                            Else
                                                ChangedTarif.DefaultBallanceOption = False
                                            End If
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 2
                                            ' Fields 2 to 4 of this group are plain boolean
                                            ' switches.
                                            ChangedTarif.BlockWithoutAgent = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 3
                                            ChangedTarif.InputTrafWithOutput = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 4
                                            ChangedTarif.UseTimePay = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                Case 3
                                    ' Group 3 holds the rules for changing tariff, including the
                                    ' list of tariffs this one may change to.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' The change cost gets the separator swap before
                                            ' assignment.
                                            ChangedTarif.ChangeTarifCost = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 1
                                            ' ChangeTarifTerms2 takes the rounded integer from
                                            ' CInt.
                                            ChangedTarif.ChangeTarifTerms2 = CInt(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 2
                                            ' Fields 2 to 4 of this group are plain boolean
                                            ' switches.
                                            ChangedTarif.GetoutAfterPeriod = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 3
                                            ChangedTarif.ResetTrafficAfterSetTarif = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 4
                                            ChangedTarif.RefreshIP = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 5
                                            ' The list is cleared first, so every request replaces
                                            ' the whole set rather than adding to it.
                                            ChangedTarif.TarifsToChange.Clear()
                                            Dim TarifNotFoundErrorCount As Boolean = False
                                            ' Each part from index 5 to the end of the array is
                                            ' one candidate GUID. This is the only field that
                                            ' reads past index 5.
                                            For i = 5 To MyCommand.Length - 1
                                                ' Parts that are not numeric are skipped without any
                                                ' error.
                                                If IsNumeric(MyCommand(i)) = True Then
                                                    Dim TarifGUID As Long = MyCommand(i)
                                                    ' The tariff's own GUID is never added to its own
                                                    ' list.
                                                    If TarifGUID = ChangedTarif.GUID Then Continue For
                                                    Dim FindedTarif As TarifInfo = Nothing
                                                    FindedTarif = FindIndexCore.FindTarifIndexFromGUID(TarifGUID)
                                                    If IsNothing(FindedTarif) = False Then
                                                        ChangedTarif.TarifsToChange.Add(TarifGUID)
                                                    Else
                                                        ' These two fixed values are accepted even though no
                                                        ' tariff with that GUID exists.
                                                        If TarifGUID = 12211221122112 Or TarifGUID = 777777777777 Then
                                                            ChangedTarif.TarifsToChange.Add(TarifGUID)
                                                        Else
                                                            ' An unknown GUID does not stop the loop, and known
                                                            ' GUIDs after it are still added. For example, parts
                                                            ' "101", "abc" and "999" where only tariff 101
                                                            ' exists leave the list as {101}. "abc" is ignored,
                                                            ' and the reply is "Tariff not found!".
                                                            TarifNotFoundErrorCount = True
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            ' Success is reported only when every numeric part was
                                            ' either found or one of the fixed values.
                                            If TarifNotFoundErrorCount = False Then
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"})
                                            End If
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                Case 4
                                    ' Group 4 holds the descriptive text, DHCP pools, PPP profiles
                                    ' and interfaces.
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' Description and contract prefix are stored verbatim.
                                            ChangedTarif.TarifDescr = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 1
                                            ChangedTarif.ContractPreffix = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 2
                                            ' Fields 2 and 3 of this group are plain boolean
                                            ' switches.
                                            ChangedTarif.MakeStaticMACOnly = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 3
                                            ChangedTarif.NoWriteGetway = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 4
                                            ' Zero unlinks the pool. Any other value, negative
                                            ' ones included, is looked up as a DHCP pool GUID.
                                            Dim PoolGUID As Long = MyCommand(5)
                                            If PoolGUID = 0 Then
                                                ChangedTarif.LinkedPoolGUID = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            Else
                                                Dim FindedPool As DHCPpool = FindIndexCore.FindDHCPPoolIndexFromGUID2(PoolGUID)
                                                If IsNothing(FindedPool) = False Then
                                                    ' The found pool's GUID is stored, so only
                                                    ' resolvable pools are linked.
                                                    ChangedTarif.LinkedPoolGUID = FindedPool.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                End If
                                            End If
                                        Case 5
                                            ' Same rules as field 4, for LinkedPoolGUID2.
                                            Dim PoolGUID As Long = MyCommand(5)
                                            If PoolGUID = 0 Then
                                                ChangedTarif.LinkedPoolGUID2 = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            Else
                                                Dim FindedPool As DHCPpool = FindIndexCore.FindDHCPPoolIndexFromGUID2(PoolGUID)
                                                If IsNothing(FindedPool) = False Then
                                                    ChangedTarif.LinkedPoolGUID2 = FindedPool.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                End If
                                            End If
                                        Case 6
                                            ' Empty text clears the profile and succeeds. Any
                                            ' other text must match a known profile name.
                                            If MyCommand(5).Length > 0 Then
                                                ' The names are built fresh on each request as the
                                                ' distinct, non-empty PPP profile names across every
                                                ' ConnectParams entry.
                                                Dim AllPPPNamesList As New List(Of String)
                                                For ai5 = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    Dim _AllPPPProfiles() As String = MyParams.ConnectParams(ai5).PPPprofiles.ToArray
                                                    For ai6 = 0 To _AllPPPProfiles.Length - 1
                                                        Dim MyProfileName As String = _AllPPPProfiles(ai6)
                                                        If MyProfileName.Length > 0 Then
                                                            ' List IndexOf uses ordinal string equality, so
                                                            ' names differing only in case count as two entries.
                                                            ' For the same reason, "Default" would not match a
                                                            ' stored "default" at the check below.
                                                            If AllPPPNamesList.IndexOf(MyProfileName) < 0 Then
                                                                AllPPPNamesList.Add(MyProfileName)
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                                ' The check matches the exact text, so a profile
                                                ' name must be sent with the same case and spacing
                                                ' it has in the connection parameters.
                                                If AllPPPNamesList.IndexOf(MyCommand(5)) > -1 Then
                                                    ChangedTarif.PPPprofile = MyCommand(5)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    ' A name that no connection offers is refused and
                                                    ' the tariff keeps its previous profile.
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"})
                                                End If
                                            Else
                                                ChangedTarif.PPPprofile = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case 7
                                            ' Same checks as field 6, but the result goes to
                                            ' PPPprofile2.
                                            If MyCommand(5).Length > 0 Then
                                                Dim AllPPPNamesList As New List(Of String)
                                                For ai4 = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    Dim _AllPPPProfiles() As String = MyParams.ConnectParams(ai4).PPPprofiles.ToArray
                                                    For ai3 = 0 To _AllPPPProfiles.Length - 1
                                                        Dim MyProfileName As String = _AllPPPProfiles(ai3)
                                                        If MyProfileName.Length > 0 Then
                                                            If AllPPPNamesList.IndexOf(MyProfileName) < 0 Then
                                                                AllPPPNamesList.Add(MyProfileName)
                                                            End If
                                                        End If
                                                    Next
                                                Next
                                                If AllPPPNamesList.IndexOf(MyCommand(5)) > -1 Then
                                                    ChangedTarif.PPPprofile2 = MyCommand(5)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "PPP profile with name '" & MyCommand(5) & "' not found!"})
                                                End If
                                            Else
                                                ChangedTarif.PPPprofile2 = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case 8
                                            ' The value is an interface GUID, and the tariff
                                            ' stores that interface's name, not the GUID. Zero
                                            ' clears it to an empty string.
                                            Dim InterFaceGUID As Long = CLng(MyCommand(5))
                                            If InterFaceGUID = 0 Then
                                                ChangedTarif.DefInterface = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            Else
                                                ' Every ConnectParams entry is scanned from last to
                                                ' first. The first interface with a matching GUID
                                                ' supplies the name, and the GoTo skips the
                                                ' not-found reply.
                                                For ai = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each _Interface As InterfaceBallanceInfo In MyParams.ConnectParams(ai).InterfaceBallance
                                                        If _Interface.GUID = InterFaceGUID Then
                                                            ChangedTarif.DefInterface = _Interface.InterfaceName
                                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                            GoTo ExitSetTarifInterface
                                                        End If
                                                    Next
                                                Next
                                                ' This is reached only when no interface in any
                                                ' connection matched, and the tariff's DefInterface
                                                ' is left unchanged.
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"})
ExitSetTarifInterface:
                                            End If
                                        Case 9
                                            ' Same lookup as field 8, but the name goes to
                                            ' OutInterface2.
                                            Dim InterFaceGUID As Long = CLng(MyCommand(5))
                                            If InterFaceGUID = 0 Then
                                                ChangedTarif.OutInterface2 = ""
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            Else
                                                For ai = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    For Each _Interface As InterfaceBallanceInfo In MyParams.ConnectParams(ai).InterfaceBallance
                                                        If _Interface.GUID = InterFaceGUID Then
                                                            ChangedTarif.OutInterface2 = _Interface.InterfaceName
                                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                            GoTo ExitSetTarifInterface1
                                                        End If
                                                    Next
                                                Next
                                                ' Reached only when no interface matched, and
                                                ' OutInterface2 is left unchanged.
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Interface not found!"})
ExitSetTarifInterface1:
                                            End If
                                        Case 10
                                            ' The text is stored verbatim.
                                            ChangedTarif.Information = MyCommand(5)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                Case 5
                                    ' Group 5 holds the links to reserving, turbo, promised
                                    ' payment and friendly access services. Field numbers 3 and 4
                                    ' have no case and fall to "Unknown parameter!".
                                    Select Case Int(MyCommand(4))
                                        Case 0
                                            ' Fields 0 to 2 switch the services on or off; the
                                            ' linked service objects are chosen with fields 6 to
                                            ' 8.
                                            ChangedTarif.ReservingEnabled = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 1
                                            ChangedTarif.TurboEnabled = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 2
                                            ChangedTarif.DelayedFeeEnabled = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 5
                                            ChangedTarif.GroupOnBallance = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        Case 6
                                            ' Zero or below clears the reservation link to 0. A
                                            ' positive value must match a reserving service.
                                            Dim RevGUID As Long = MyCommand(5)
                                            If RevGUID > 0 Then
                                                Dim RevInfo As ReservingInfo = FindIndexCore.FindReservationFromGUID(CLng(RevGUID))
                                                If IsNothing(RevInfo) = False Then
                                                    ' The stored GUID comes from the found reservation
                                                    ' object.
                                                    ChangedTarif.LinkedReservation = RevInfo.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Reserving service not found!"})
                                                End If
                                            Else
                                                ChangedTarif.LinkedReservation = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case 7
                                            ' Same pattern as field 6: a positive value must
                                            ' resolve through FindTurboFromGUID, and zero or below
                                            ' stores 0.
                                            Dim TurboGUID As Long = MyCommand(5)
                                            If TurboGUID > 0 Then
                                                Dim RevInfo As TurboInfo = FindIndexCore.FindTurboFromGUID(CLng(TurboGUID))
                                                If IsNothing(RevInfo) = False Then
                                                    ChangedTarif.LinkedTurbo = RevInfo.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Turbo service not found!"})
                                                End If
                                            Else
                                                ChangedTarif.LinkedTurbo = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case 8
                                            ' Same pattern again for the promised payment service
                                            ' through FindDelayedPayFromGUID.
                                            Dim DelayedPayReservingGUID As Long = MyCommand(5)
                                            If DelayedPayReservingGUID > 0 Then
                                                Dim RevInfo As DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(CLng(DelayedPayReservingGUID))
                                                If IsNothing(RevInfo) = False Then
                                                    ChangedTarif.LinkedDelayedPay = RevInfo.GUID
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Promised payment service not found!"})
                                                End If
                                            Else
                                                ChangedTarif.LinkedDelayedPay = 0
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case 9
                                            ' A plain boolean switch; the service it uses is set
                                            ' with field 12.
                                            ChangedTarif.UseFriendlyAccess = CBool(MyCommand(5))
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        ' Fields 10 and 11 change nothing and answer WAITER with
                                        ' False instead of True.
                                        Case 10
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False})
                                        Case 11
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False})
                                        Case 12
                                            ' The value is looked up among custom services through
                                            ' FindServiceIndexFromGUID.
                                            Dim FriendlyAccessGUID As Long = CLng(MyCommand(5))
                                            If FriendlyAccessGUID > 0 Then
                                                Dim _FriendlyAccessInfo As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(FriendlyAccessGUID)
                                                If IsNothing(_FriendlyAccessInfo) = False Then
                                                    ChangedTarif.LinkedFriendlyAccess = _FriendlyAccessInfo.GUID
                                                    ' The object held in _CurFrienlyAccess is dropped
                                                    ' together with the GUID change, so nothing from the
                                                    ' previous link stays attached.
                                                    ChangedTarif._CurFrienlyAccess = Nothing
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                                Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Promised payment service not found!"})
                                                End If
                                            Else
                                                ' Clearing stores -1 here, while the other links in
                                                ' this group store 0.
                                                ChangedTarif.LinkedFriendlyAccess = -1
                                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            End If
                                        Case Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                    End Select
                                Case Else
                                    ' An unknown group is refused, yet execution still reaches the
                                    ' fee re-check and the resend flag below.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' The block below runs after every request on a found tariff,
                            ' including refused ones. For each user on the changed tariff, every
                            ' user of that user's current tariff is passed to
                            ' BG_Fee.CheckTariffFeeExist.
                            Try
                                ' Both loops count down from the last index, one over this
                                ' tariff's users and one over the users of each user's current
                                ' tariff.
                                For User_c = ChangedTarif.UsersFromTarif.Count - 1 To 0 Step -1
                                    Dim _User As User = ChangedTarif.UsersFromTarif(User_c)
                                    For TariffUsers_c = _User.Billing.Tarif.UsersFromTarif.Count - 1 To 0 Step -1
                                        ' New lists are created for each user so dates from one
                                        ' user never carry over to the next.
                                        Dim DaysWithNegativeBallance As New List(Of Date)
                                        Dim DaysWithPositiveBallance As New List(Of Date)
                                        DaysWithNegativeBallance.AddRange(_User.Billing.Tarif.UsersFromTarif(TariffUsers_c).Billing.DaysInLastMonthWithNegativeBallance2)
                                        DaysWithNegativeBallance.AddRange(_User.Billing.Tarif.UsersFromTarif(TariffUsers_c).Billing.DaysInLastMonthWithPositiveBallance2)
                                        ' The negative-balance list is filled from the user's
                                        ' billing dates before the call. The two lists travel with
                                        ' the user to the fee check.
                                        BG_Fee.CheckTariffFeeExist(_User.Billing.Tarif.UsersFromTarif(TariffUsers_c), DaysWithNegativeBallance, DaysWithPositiveBallance)
                                    Next
                                Next
                                ' NeedToSync is set only if the whole loop completes. An exception
                                ' inside it skips this flag, and the error is only logged because
                                ' the reply has already been sent.
                                ChangedTarif.NeedToSync = True
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                            ' This flag is raised whenever the tariff was found, whether or not
                            ' the requested change succeeded.
                            NeedToResend_Tarifs = True
                        Else
                            ' An unknown tariff GUID ends the request here, with no fee re-check
                            ' and no resend flag.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is logged before anything else so it is recorded even if the reply cannot
            ' be sent.
            ErrorToLog(ex)
            ' The connection type is tested again, so only API_Engine connections receive the
            ' error details.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' The reply joins the exception message and stack trace with NewLineConst and
                ' echoes the request ID from index 1.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

End Module
End Namespace
