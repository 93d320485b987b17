' Handles the SET_TRAFFIC_LIMIT API command, which changes one field of a client's or a tariff's
' day or month traffic limits. The single Sub reads the command as a string array. Index 1 is the
' command id, echoed in every reply. Index 2 picks client or tariff, index 3 holds the object's
' GUID, index 4 picks day or month limits, index 5 picks the field and index 6 holds the new
' value. After connection, permission and lookup checks, a nested Select converts and writes the
' value, then answers WAITER with True or WAITER_BAD with a reason, and the outer Catch turns any
' exception into a WAITER_BAD reply.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Requests that fail the first two checks are dropped with no reply at all, so a caller on
    ''' another connection type or without a cashier should not wait for an answer. Past those
    ''' checks, the other paths end by sending WAITER or WAITER_BAD for the command id.
    ''' </summary>
    Friend Sub Service_SET_TRAFFIC_LIMIT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            ' This check runs before MyCommand is read, so a dropped request never throws on bad
            ' arguments.
            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then Exit Sub
            If IsNothing(CIND) Then Exit Sub
            '$SET_TRAFFIC_LIMIT(0.CmdID,1.Object type,2.Object GUID,3.Traffic limit type,4.Traffic limit parameter,5.Value)
            'ObjectType=0-Client; ObjectType=1-Tariff;LimitType=0-Day Limit;LimitType=1-Month Limit;LimitParam=0-Traf amount;1-Rx limit;2-Tx limit;3-Threshold;4-StepedMinRx;5-StepedMinTx;6-StepedThreshold;7-Reset month traffic on new month;8-Block user on zero traffic;9-Current period start

            Dim ObjType As Integer = CInt(MyCommand(2))
            ' Non-numeric text in index 2 makes CInt throw, and the Catch answers "Bad command
            ' parameters!" instead. This line only handles numbers outside 0 and 1, such as 2 or
            ' -1.
            If ObjType < 0 Or ObjType > 1 Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad object type!"}) : Exit Sub

            If ObjType = 0 Then
                ' Client edits need the EditClient permission. The refusal text is entry 1125 of
                ' Core_Base.Strings, formatted with the cashier's login.
                If CIND.CheckPermission(Core_Base.CashierPermission.EditClient) = False Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)}) : Exit Sub
                Dim FND_User As Integer = -1
                ' The GUID in index 3 is parsed as a Long short GUID. FND_User starts at -1 and is
                ' passed to the lookup, but nothing below reads it.
                Dim xUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(3)), 0, Nothing, FND_User)
                If IsNothing(xUser) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}) : Exit Sub
                ' The edit is logged after the value is applied, and only for a known limit type
                ' and parameter. The tariff branch writes no such entry.

                Select Case CInt(MyCommand(4))
                    ' Day parameters accept 0 to 6, 8 and 9. Parameter 7 has no day case, so a day
                    ' request with 7 falls to Case Else and changes nothing.
                    Case 0 'Day Limit
                        Select Case CInt(MyCommand(5))
                            Case 0 'Day traffic
                                ' The value is parsed directly as Decimal, so all significant
                                ' digits are kept.
                                xUser.DayTrafLimits.MaxDayTraffic = CDec(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                ' Each success reply is sent only after its assignment. A
                                ' conversion that throws therefore never yields WAITER, only the
                                ' Catch's WAITER_BAD.
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 1 'Day Limit: Rx 
                                ' Rx and Tx text goes straight to CSng with no separator swap,
                                ' unlike the traffic amount and thresholds. It must already be in
                                ' a form CSng accepts.
                                xUser.DayTrafLimits.StepRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 2 'Day Limit: Tx 
                                xUser.DayTrafLimits.StepTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 3 'Day Limit: Threshold 
                                ' As with the traffic amount, Core_Base.BadDecimalSeparator is
                                ' replaced by Core_Base.GoodDecimalSeparator before conversion.
                                xUser.DayTrafLimits.StepPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 4 'Day Limit: StepedMinRx
                                xUser.DayTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 5 'Day Limit: StepedMinTx
                                xUser.DayTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 6 'Day Limit: StepedThreshold
                                ' The steped threshold gets the same separator swap, but the
                                ' steped minimum Rx and Tx just above do not.
                                xUser.DayTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 8 'BlockOnZero
                                ' CBool converts the text in index 6. Text it cannot convert
                                ' throws, so neither the field nor the reply is reached.
                                xUser.DayTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 9 'Current Day Start
                                ' Index 6 is parsed as a Long and turned into the period start by
                                ' Core_Base.DateFromBinary. Non-numeric text throws before the
                                ' field changes.
                                xUser.DayTrafLimits.CurDayStart = Core_Base.DateFromBinary(CLng(MyCommand(6)))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case Else
                                ' The client was found, but nothing is changed. The log condition
                                ' after this Select also rejects this parameter, so no log entry
                                ' follows.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad traffic limit parameter!"})
                        End Select
                    ' Month parameters run from 0 to 9 with no gap. Only here does 7 have a case,
                    ' the reset of month traffic on the first day of the month.
                    Case 1 'Month Limit
                        Select Case CInt(MyCommand(5))
                            Case 0 'Month traffic
                                ' The month amount uses the same separator swap and Decimal
                                ' conversion as the day amount.
                                xUser.MonthTrafLimits.MaxMonthTraffic = CDec(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 1 'Month Limit: Rx 
                                xUser.MonthTrafLimits.StepRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 2 'Month Limit: Tx 
                                xUser.MonthTrafLimits.StepTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 3 'Month Limit: Threshold 
                                xUser.MonthTrafLimits.StepPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 4 'Month Limit: StepedMinRx
                                xUser.MonthTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 5 'Month Limit: StepedMinTx
                                xUser.MonthTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 6 'Month Limit: StepedThreshold
                                xUser.MonthTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 7 'ResetTrafOn1DayInMonth
                                ' As with BlockOnZero, the text must be something CBool converts,
                                ' or the Catch answers instead.
                                xUser.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 8 'BlockOnZero
                                xUser.MonthTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 9 'Current Month Start
                                ' This uses the same Long-to-date conversion as the day start,
                                ' written into CurMonthStart.
                                xUser.MonthTrafLimits.CurMonthStart = Core_Base.DateFromBinary(CLng(MyCommand(6)))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad traffic limit parameter!"})
                        End Select
                    Case Else
                        ' Limit types other than 0 and 1 arrive here before index 5 or 6 is read,
                        ' so neither is converted.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad traffic limit type!"})
                End Select
                ' The condition repeats the pairs the Selects accept. Type 0 with parameter 3 is
                ' logged, type 0 with 7 is not, and type 1 with 7 is. AndAlso and OrElse stop
                ' early, so for a bad type index 5 is not parsed again. An edit whose conversion
                ' threw never reaches this line. A new parameter case needs its number admitted
                ' here too, or its edits go unlogged.
                If (CInt(MyCommand(4)) = 0 AndAlso CInt(MyCommand(5)) >= 0 AndAlso CInt(MyCommand(5)) <= 9 AndAlso CInt(MyCommand(5)) <> 7) OrElse (CInt(MyCommand(4)) = 1 AndAlso CInt(MyCommand(5)) >= 0 AndAlso CInt(MyCommand(5)) <= 9) Then Core_Base.WriteActionLog(Core_Base.InitiatorAction.ClientEdited, Core_Base.InitiatorType.CashierAPI, CIND.GUID, xUser.Autorize.ShortGUID, 0, xUser.Autorize.Client)
            ElseIf ObjType = 1 Then
                ' Tariff edits check ProcessTarifs instead of EditClient but reuse the same
                ' refusal string.
                If CIND.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) = False Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)}) : Exit Sub
                ' Index 3 is parsed as a Long and passed to a lookup that, unlike the client
                ' lookup, takes no index argument.
                Dim xTarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(CLng(MyCommand(3)))
                If IsNothing(xTarif) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}) : Exit Sub

                ' This Select mirrors the client one case for case, writing into the tariff's
                ' DayTrafLimits and MonthTrafLimits. A change to a case in one branch normally
                ' needs the same change in the other.
                Select Case CInt(MyCommand(4))
                    Case 0 'Day Limit
                        Select Case CInt(MyCommand(5))
                            Case 0 'Day traffic
                                ' The day amount is converted to Decimal after the separator swap,
                                ' the same way as for a client.
                                xTarif.DayTrafLimits.MaxDayTraffic = CDec(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 1 'Day Limit: Rx 
                                ' As in the client branch, Rx and Tx text gets no separator swap
                                ' before CSng.
                                xTarif.DayTrafLimits.StepRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 2 'Day Limit: Tx 
                                xTarif.DayTrafLimits.StepTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 3 'Day Limit: Threshold 
                                xTarif.DayTrafLimits.StepPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 4 'Day Limit: StepedMinRx
                                xTarif.DayTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 5 'Day Limit: StepedMinTx
                                xTarif.DayTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 6 'Day Limit: StepedThreshold
                                xTarif.DayTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 8 'BlockOnZero
                                ' Text that CBool cannot convert throws and is answered by the
                                ' Catch.
                                xTarif.DayTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 9 'Current Day Start
                                ' The tariff day start is converted exactly as the client's,
                                ' through Core_Base.DateFromBinary on a Long.
                                xTarif.DayTrafLimits.CurDayStart = Core_Base.DateFromBinary(CLng(MyCommand(6)))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case Else
                                ' As for clients, day parameter 7 is rejected here and the tariff
                                ' is left unchanged.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad traffic limit parameter!"})
                        End Select
                    Case 1 'Month Limit
                        Select Case CInt(MyCommand(5))
                            Case 0 'Month traffic
                                ' The month amount gets the separator swap and Decimal conversion.
                                xTarif.MonthTrafLimits.MaxMonthTraffic = CDec(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 1 'Month Limit: Rx 
                                xTarif.MonthTrafLimits.StepRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 2 'Month Limit: Tx 
                                xTarif.MonthTrafLimits.StepTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 3 'Month Limit: Threshold 
                                xTarif.MonthTrafLimits.StepPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 4 'Month Limit: StepedMinRx
                                xTarif.MonthTrafLimits.MinStepedRx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 5 'Month Limit: StepedMinTx
                                xTarif.MonthTrafLimits.MinStepedTx = CSng(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 6 'Month Limit: StepedThreshold
                                xTarif.MonthTrafLimits.MinStepedPriority = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 7 'ResetTrafOn1DayInMonth
                                ' Only the month limits of a tariff carry the first-day reset
                                ' flag, so it has no day case above.
                                xTarif.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 8 'BlockOnZero
                                xTarif.MonthTrafLimits.BlockOnZero = CBool(MyCommand(6))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case 9 'Current Month Start
                                ' Non-numeric text throws here before CurMonthStart changes.
                                xTarif.MonthTrafLimits.CurMonthStart = Core_Base.DateFromBinary(CLng(MyCommand(6)))
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CBool(True)})
                            Case Else
                                ' Unknown month parameters, for example 10, change nothing and
                                ' answer with this reason.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad traffic limit parameter!"})
                        End Select
                    Case Else
                        ' Types other than 0 and 1 leave the tariff untouched.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad traffic limit type!"})
                End Select
            End If
        Catch ex As Exception
            ' Any conversion or lookup exception ends here. It is logged, and the terminal gets
            ' WAITER_BAD for that command id when the id is present.
            Core_Base.ErrorToLog(ex, "", False, False, False)
            ' The length check guards the echo of index 1, so an array with fewer than two items
            ' is logged but gets no reply. An array that is long enough for index 1 but short of
            ' index 6 throws IndexOutOfRange above and is answered here.
            If MyCommand IsNot Nothing AndAlso MyCommand.Length > 1 Then
                ' The empty inner Catch keeps a failing send from throwing out of this handler
                ' after the original error is already logged.
                Try
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad command parameters!"})
                Catch
                End Try
            End If
        End Try
    End Sub

End Module
End Namespace
