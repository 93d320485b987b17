' Handles a cashier command that edits or adds a scheduled payment, either on a client's billing
' record or on a money account, from a string array of command fields. The command is ignored when
' it has one field or fewer or no cashier is given; a cashier without EditMoneyStat permission is
' refused. An existing payment whose GUID matches the requested id is edited in place, otherwise a
' new one is appended. Client payments get their planned size from BG_Fee.ProcessNewFee and may
' queue a trigger entry in MyParams.TriggerStack. Money-account payments copy PaySize as the
' planned size and set NeedToResend_MoneyAccounts. Errors are logged and, for API connections,
' reported back with a WAITER_BAD reply.
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Imports System.Xml.Serialization
Imports ZentaLia.Settings
Imports ZentaLia.Core_Base
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Reads MyCommand fields by position, so the field order the caller sends decides which value
    ''' lands in date, size, comment and period. API_Engine connections get a WAITER or WAITER_BAD
    ''' reply keyed by MyCommand(1); other connections get no reply from this method.
    ''' </summary>
    Friend Sub Service_ADD_SCHEDULED_PAY(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditMoneyStat) Then
                        ' Only a non-API connection whose field 7 is exactly "0" takes the client
                        ' branch; any other field 7 value, and every API_Engine connection, takes
                        ' the money-account branch. For a terminal, field 1 is the client short
                        ' GUID, 2 the payment id, 3 a UNIX date, 4 the size, 5 the comment and 6
                        ' the period type.
                        If (ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) AndAlso (MyCommand(7) = "0") Then
                            Dim UI As User
                            If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                UI = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0, Nothing, -1)
                            Else
                                UI = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            End If
                            If Not IsNothing(UI) Then
                                ' The cashier may act on the client if its LinkedObjects holds the
                                ' client's tariff or group GUID, or if it has Administration and
                                ' the client has both the null tariff and the null group. Or and
                                ' And evaluate every operand here, so UI.Billing.Tarif and Group
                                ' must both be non-null.
                                If CIND.LinkedObjects.IndexOf(UI.Billing.Tarif.GUID) > -1 Or CIND.LinkedObjects.IndexOf(UI.Billing.Group.GUID) > -1 Or (CIND.CheckPermission(CashierPermission.Administration) And UI.Billing.Tarif.GUID = NullTarif.GUID And UI.Billing.Group.GUID = NullGroup.GUID) Then
                                    Dim ID_SCP As Integer
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        ID_SCP = CInt(MyCommand(4))
                                    Else
                                        ID_SCP = CInt(MyCommand(2))
                                    End If
                                    ' Walks the list from the end, so if several entries share the
                                    ' id, the last one is edited and the method exits after it.
                                    For i As Integer = UI.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                        If UI.Billing.ScheduledPaying(i).GUID = ID_SCP Then
                                            Dim SCP As User.BillingInfo.ScheduledPayingInfo = UI.Billing.ScheduledPaying(i)
                                            If Not IsNothing(SCP) Then
                                                ' Changed stays True once set: the flag is cleared
                                                ' only when date and size both match the incoming
                                                ' values and the payment was not already Changed.
                                                ' For example, same date, size "100.5" against
                                                ' stored "100.5" and Changed False gives False; a
                                                ' new date gives True.
                                                Dim isChanged As Boolean = Not ((DateTime.Compare(SCP.PayDate, DateFromUNIXtime(MyCommand(3))) = 0) And (SCP.PaySize = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And (Not SCP.Changed))
                                                SCP.PayDate = DateFromUNIXtime(MyCommand(3))
                                                ' The size is kept as text with the bad decimal
                                                ' separator swapped for the good one, the same form
                                                ' used in the comparison above.
                                                SCP.PaySize = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                SCP.Comment = MyCommand(5)
                                                SCP.PeriodType = CInt(MyCommand(6))
                                                SCP.Changed = isChanged
                                                Try
                                                    ' A trigger entry is queued only for a client with
                                                    ' MinusOnPrevPay set, StatusON off and a PreFee
                                                    ' tariff.
                                                    If (UI.Billing.MinusOnPrevPay = True) And (UI.Billing.StatusON = False) And (UI.Billing.Tarif.PayTime = PayTimeInfo.PreFee) Then
                                                        ' Scans the shared trigger stack so the same client
                                                        ' never gets a second entry with this trigger GUID;
                                                        ' a match jumps past the Add.
                                                        For j As Integer = MyParams.TriggerStack.Count - 1 To 0 Step -1
                                                            Dim sc1 As TriggerStackInfo = MyParams.TriggerStack(j)
                                                            If Not IsNothing(sc1) Then
                                                                If Not IsNothing(sc1.Usr) Then
                                                                    If sc1.Usr.Autorize.ShortGUID = UI.Autorize.ShortGUID Then
                                                                        If sc1.TriggerGUID = 123456789 Then
                                                                            GoTo DONTADD_USR2STACK
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                        ' Queues a new entry for the client with the fixed
                                                        ' trigger GUID and the Other object type.
                                                        Dim NewSC1 As New TriggerStackInfo(CLng(123456789), UI, ScritStackObjectType.Other, 0, Nothing, Nothing)
                                                        If Not IsNothing(NewSC1) Then
                                                            MyParams.TriggerStack.Add(NewSC1)
                                                        End If
DONTADD_USR2STACK:
                                                    End If
                                                    ' ShortCycle is set whenever the client is edited,
                                                    ' whether or not a trigger was queued. Any exception
                                                    ' in this block is swallowed, so the edit is still
                                                    ' logged and answered.
                                                    BG_Fee.ShortCycle = True
                                                Catch ex As Exception

                                                End Try
                                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                                    WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, UI.Autorize.ShortGUID, SCP.GUID, SCP.Comment)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False})
                                                Else
                                                    WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.Cashier, CIND.GUID, UI.Autorize.ShortGUID, SCP.GUID, SCP.Comment)
                                                End If
                                            End If
                                            ' New lists are filled from the client's negative- and
                                            ' positive-balance day collections, so ProcessNewFee
                                            ' receives lists separate from the client's own
                                            ' collections.
                                            Dim CList0 As New List(Of Date)
                                            Dim CList1 As New List(Of Date)
                                            CList0.AddRange(UI.Billing.DaysInLastMonthWithNegativeBallance2)
                                            CList1.AddRange(UI.Billing.DaysInLastMonthWithPositiveBallance2)
                                            ' Recomputes the planned amount from the edited date,
                                            ' size and period. Exit Sub ends the command here, so
                                            ' the add path and the NeedToUpdateRecomendations flag
                                            ' below are skipped on an edit.
                                            SCP.PlannedPaySize = BG_Fee.ProcessNewFee(SCP, CList0, CList1, 0, False, False, 0, True, False, 0)
                                            Exit Sub
                                        End If
                                    Next
                                    ' Reached only when no existing payment has the requested id;
                                    ' the new payment is built with that id and the same field
                                    ' layout as an edit.
                                    If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then '[DATE],[SIZE],[COMMENT]
                                        Dim NewSCP As New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(MyCommand(3)), MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator), MyCommand(5), UI, ID_SCP, CInt(MyCommand(6)))
                                        Dim CList0 As New List(Of Date)
                                        Dim CList1 As New List(Of Date)
                                        CList0.AddRange(UI.Billing.DaysInLastMonthWithNegativeBallance2)
                                        CList1.AddRange(UI.Billing.DaysInLastMonthWithPositiveBallance2)
                                        ' The planned amount is computed before the payment joins
                                        ' the client's list, using the same fee call as an edit.
                                        NewSCP.PlannedPaySize = BG_Fee.ProcessNewFee(NewSCP, CList0, CList1, 0, False, False, 0, True, False, 0)
                                        ' The add is logged before the payment is appended to the
                                        ' client's list.
                                        WriteActionLog(InitiatorAction.ClientScheduledPaymentAdd, InitiatorType.Cashier, CIND.GUID, UI.Autorize.ShortGUID, NewSCP.GUID, NewSCP.Comment)
                                        If Not IsNothing(NewSCP) Then
                                            UI.Billing.ScheduledPaying.Add(NewSCP)
                                        End If
                                    Else
                                        Dim NewSCP As New User.BillingInfo.ScheduledPayingInfo(DateFromBinary(MyCommand(5)), MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator), MyCommand(3), UI, ID_SCP, CInt(MyCommand(7)))
                                        Dim CList0 As New List(Of Date)
                                        Dim CList1 As New List(Of Date)
                                        CList0.AddRange(UI.Billing.DaysInLastMonthWithNegativeBallance2)
                                        CList1.AddRange(UI.Billing.DaysInLastMonthWithPositiveBallance2)
                                        NewSCP.PlannedPaySize = BG_Fee.ProcessNewFee(NewSCP, CList0, CList1, 0, False, False, 0, True, False, 0)
                                        WriteActionLog(InitiatorAction.ClientScheduledPaymentAdd, InitiatorType.CashierAPI, CIND.GUID, UI.Autorize.ShortGUID, NewSCP.GUID, NewSCP.Comment)
                                        If Not IsNothing(NewSCP) Then
                                            UI.Billing.ScheduledPaying.Add(NewSCP)
                                        End If
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), NewSCP.GUID})
                                    End If
                                    ' Set only after an add, because an edit leaves the method
                                    ' earlier.
                                    UI.Billing.NeedToUpdateRecomendations = True
                                Else
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                                    End If
                                End If
                            Else
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                                End If
                            End If
                        Else
                            ' Money-account branch: the account GUID comes from field 2 for
                            ' API_Engine connections and from field 1 otherwise.
                            Dim MyMoneyAccount As MoneyAccountInfo
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                MyMoneyAccount = FindMoneyAccountFromGUID(CLng(MyCommand(2)))
                            Else
                                MyMoneyAccount = FindMoneyAccountFromGUID(CLng(MyCommand(1)))
                            End If
                            If Not IsNothing(MyMoneyAccount) Then
                                Dim ID_SCP As Integer
                                ' The payment id is read from field 4 for API_Engine connections
                                ' and from field 2 otherwise.
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    ID_SCP = CInt(MyCommand(4))
                                Else
                                    ID_SCP = CInt(MyCommand(2))
                                End If
                                ' Same backward scan as for clients; the last entry with a
                                ' matching GUID is edited and the method exits.
                                For i As Integer = MyMoneyAccount.ScheduledPaying.Count - 1 To 0 Step -1
                                    Dim SCP As User.BillingInfo.ScheduledPayingInfo = MyMoneyAccount.ScheduledPaying(i)
                                    If Not IsNothing(SCP) Then
                                        If MyMoneyAccount.ScheduledPaying(i).GUID = ID_SCP Then
                                            Dim tmp_SCP As User.BillingInfo.ScheduledPayingInfo = SCP
                                            If Not IsNothing(tmp_SCP) Then
                                                ' Same sticky Changed rule as for client payments:
                                                ' it is cleared only when date and size both match
                                                ' and it was not already set.
                                                Dim isChanged As Boolean = Not ((DateTime.Compare(tmp_SCP.PayDate, DateFromUNIXtime(MyCommand(3))) = 0) And (tmp_SCP.PaySize = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And (Not tmp_SCP.Changed))
                                                tmp_SCP.PayDate = DateFromUNIXtime(MyCommand(3))
                                                tmp_SCP.PaySize = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                tmp_SCP.Comment = MyCommand(5)
                                                tmp_SCP.PeriodType = CInt(MyCommand(6))
                                                tmp_SCP.Changed = isChanged
                                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                                    ' For money accounts the log's subject argument is
                                                    ' the payment id rather than a client short GUID.
                                                    WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, ID_SCP, tmp_SCP.GUID, tmp_SCP.Comment)
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False})
                                                Else
                                                    WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.Cashier, CIND.GUID, ID_SCP, tmp_SCP.GUID, tmp_SCP.Comment)
                                                End If
                                                ' Money-account payments take PaySize as the planned
                                                ' amount directly, with no fee calculation.
                                                tmp_SCP.PlannedPaySize = tmp_SCP.PaySize
                                                ' Marks money accounts as needing to be sent out
                                                ' again after the edit.
                                                NeedToResend_MoneyAccounts = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                Next
                                ' No matching id: a new payment is created with no owning user,
                                ' using the UNIX date and size from fields 3 and 4.
                                Dim NewSCP As New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(MyCommand(3)), MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator), MyCommand(5), Nothing, ID_SCP, CInt(MyCommand(6)))
                                NewSCP.PlannedPaySize = NewSCP.PaySize
                                ' The add is logged against the money account's GUID.
                                WriteActionLog(InitiatorAction.ClientScheduledPaymentAdd, InitiatorType.CashierAPI, CIND.GUID, MyMoneyAccount.GUID, NewSCP.GUID, NewSCP.Comment)
                                If Not IsNothing(NewSCP) Then
                                    MyMoneyAccount.ScheduledPaying.Add(NewSCP)
                                    NeedToResend_MoneyAccounts = True
                                End If
                                ' API callers receive the new payment's GUID in the WAITER reply.
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), NewSCP.GUID})
                                End If
                            Else
                                ' An unknown account GUID is reported only to API callers; other
                                ' connections get no reply.
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Money account not found!"})
                                End If
                            End If

                        End If
                    Else
                        ' Cashier lacks EditMoneyStat: API callers get the message from Strings
                        ' formatted with the cashier login, and nothing is changed.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as a failed CLng or CInt on a field or too few fields, lands
            ' here; it is logged and API callers get the exception message.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message})
            End If
        End Try
    End Sub
End Module
End Namespace
