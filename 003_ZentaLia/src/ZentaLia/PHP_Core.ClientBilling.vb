' Answers one cashier API request that targets a single subscriber's billing data, after the
' request path has been split into segments and padded. The fourth segment picks one of three
' kinds of branch. A property branch reads a value or writes a new one. A nested branch reads
' further segments for the day limits, month limits, scheduled payments or services. An action
' branch runs a command such as ADDCASH, SETTARIFF or STARTPROMISEDPAYMENT. Reads answer with the
' current value through SBG.MakePHPanswer and SBG.SendToPHP. Writes and actions first check a
' cashier permission on CIND, validate the input, change the User object or call a billing helper,
' and then reply "OK". Many of them also write an action-log entry. Failures are answered through
' SBG.SendPHPerror with a PHP_State code and the echoed path. A request that no branch answers
' gets one Bad_Path reply at the end.
Imports System.Net.HttpListener
Imports System.Net.Sockets
Imports System.Text
Imports System.Net.Mail
Imports System.Web.Script.Serialization

Namespace ZentaLia
Partial Module PHP_Core
    ''' <summary>
    ''' Answers one cashier API request about one subscriber's billing data. Path(3) names the
    ''' property or action, and Path(4) and Path(5) address an item below it. Value is Nothing for a
    ''' read; for a write it carries the new value under the key "value". Action commands take their
    ''' arguments from dict through CheckPHPkeys instead. Every branch that answers ends in Exit
    ''' Sub. Any path that leaves the Select Case gets the Unknown path error at the bottom, so a
    ''' branch that answered and then fell through would send two replies. CMD_Level is ByRef and is
    ''' left at the level last handled (3, 4 or 5).
    ''' </summary>
    Friend Sub PHP_Client_BillingInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Usr As User, SBG As ServiceBG, CIND As Settings.CashierInfo, client As TcpClient, Value As Dictionary(Of String, Object), PHPterminl As Settings.ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        ' Level 3 is the level of every top-level name. Only the DAYLIMITSINFO and MONTHLIMITSINFO
        ' branches and the item forms of SCHEDULEDPAYING and SERVICES raise it, to 4 or 5. After
        ' any other name, a caller reading CMD_Level back sees 3. A non-numeric item segment under
        ' SCHEDULEDPAYING or SERVICES also leaves it at 3, because the raise to 5 happens only
        ' after IsNumeric has passed.
        CMD_Level = 3
        ' Matching ignores case, because the segment is upper-cased before the Select. Path(3) has
        ' to exist, and several branches also read Path(4) and Path(5) without a length check. The
        ' list must therefore be padded with empty strings for unused levels.
        Select Case Path(3).ToUpper
            ' The subscriber-level personal fee. Reads need no permission, as for every plain
            ' top-level read in this method. Writes need ChangeBallance, the same permission used
            ' by the two tariff-change fields that follow. A successful write is logged as
            ' ClientEdited with the cashier GUID, the subscriber's ShortGUID, 0 and
            ' Usr.Autorize.Client. Most logged property writes further down use this same argument
            ' list.
            Case "PERSONALFEE"
                ' The level gate used by every top-level case. The request may go no deeper than
                ' the segment being handled. With CMD_Level 3, a BasePathLevel of 4 passes because
                ' 3 <= 3. A BasePathLevel of 5 fails because 4 > 3, and the request drops to the
                ' Unknown path error at the end.
                If BasePathLevel - 1 <= CMD_Level Then
                    ' Value is Nothing only for a read. A write must carry the key "value",
                    ' because every write branch indexes Value("value") directly. A dictionary
                    ' without that key makes the indexer throw before any reply is sent from this
                    ' branch.
                    If IsNothing(Value) Then
                        ' The echoed path is the segments joined with dots. TrimEnd drops the dots
                        ' left by empty trailing segments. For example,
                        ' {"x","y","z","PERSONALFEE","",""} joins to "x.y.z.PERSONALFEE.." and is
                        ' sent back as "x.y.z.PERSONALFEE".
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFee, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        ' The permission is tested before the value is looked at. A cashier
                        ' without ChangeBallance therefore gets Permissoins even when the value is
                        ' not numeric. The GROUP branch further down reverses this order and tests
                        ' the value first.
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ' Writes accept only numeric values. Anything else gets Bad_Number and
                            ' leaves the field unchanged.
                            If IsNumeric(Value("value")) Then
                                ' The Object taken from the dictionary is assigned through VB's
                                ' implicit conversion to PersonalFee's type. IsNumeric accepts
                                ' numeric strings as well as numbers, so a value sent as the text
                                ' "12.5" passes the test above and is converted here rather than
                                ' refused.
                                Usr.Billing.PersonalFee = Value("value")
                                ' The OK reply goes out before WriteActionLog runs, so the reply
                                ' does not wait for the log entry. The path echoed in the reply is
                                ' the same dotted, trimmed path that the error replies carry.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                ' Bad_Number, Bad_Date and ReadonlyErr replies pass no fourth
                                ' argument to SendPHPerror. Permission replies pass
                                ' CIND.CashierLogin. Not_found, Bad_Path, Invalid_data and
                                ' Already_processed replies pass a fixed English text.
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            ' Every permission refusal in this method passes CIND.CashierLogin as
                            ' the fourth argument. This is the login of the cashier whose rights
                            ' were checked, not anything about the subscriber.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    ' Every answered branch exits here, which keeps the Unknown path error at the
                    ' bottom from being sent as a second reply.
                    Exit Sub
                End If
            ' Handled exactly like PERSONALFEE. A read needs no permission. A write needs
            ' ChangeBallance and a numeric value, and a successful write logs ClientEdited. The
            ' value is stored in Usr.Billing.PersonalFeeDisableAtTariffChanged.
            Case "PERSONALFEEDISABLEATTARIFFCHANGED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFeeDisableAtTariffChanged, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                ' The numeric value is stored through implicit conversion, so a
                                ' value sent as "1" or as the number 1 ends up in the same
                                ' property. A non-numeric string is refused by the IsNumeric test
                                ' above and leaves the property unchanged.
                                Usr.Billing.PersonalFeeDisableAtTariffChanged = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' The credit counterpart of the previous case, stored in
            ' PersonalCreditDisableAtTariffChanged. It has the same ChangeBallance rule for
            ' writes, the same numeric test and the same ClientEdited log entry.
            Case "PERSONALCREDITDISABLEATTARIFFCHANGED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalCreditDisableAtTariffChanged, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalCreditDisableAtTariffChanged = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' An action command. It never reads Value, so a request shaped like a read still runs
            ' the add. Its four arguments come from dict by way of CheckPHPkeys. Both
            ' EditMoneyStat and ChangeBallance are needed. A cashier who has only one of them gets
            ' the same Permissoins reply as one who has neither.
            Case "ADDSCHEDULEDPAYING"
                If BasePathLevel - 1 <= CMD_Level Then
                    ' Both permissions are required. And, unlike AndAlso, always evaluates both
                    ' CheckPermission calls.
                    If CIND.CheckPermission(CashierPermission.EditMoneyStat) And CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        ' The element order is fixed by the comment at the end: payday, paysize,
                        ' comment, paytype. The values here are the defaults. The payday default
                        ' is one day after the moment of the request.
                        Dim Params() = {Now.AddDays(1), 0, "", 0} 'payday,paysize,comment,paytype
                        ' When CheckPHPkeys returns False, nothing is sent from this branch. Any
                        ' reply about bad keys has to come from CheckPHPkeys itself. Exit Sub
                        ' below still runs, so Unknown path is not sent as well.
                        If SBG.CheckPHPkeys(PHPterminl, 4, Params, dict) Then
                            ' The new payment's GUID argument comes from GetRandomString, called
                            ' with length 7 and the ten digits 0 through 9. Params(3), the pay
                            ' type, goes last in the constructor, not in array order.
                            Dim SCP As New User.BillingInfo.ScheduledPayingInfo(Params(0), Params(1), Params(2), Usr, GetRandomString(7, {0, _
                                                                                                                                        1, _
                                                                                                                                        2, _
                                                                                                                                        3, _
                                                                                                                                        4, _
                                                                                                                                        5, _
                                                                                                                                        6, _
                                                                                                                                        7, _
                                                                                                                                        8, _
                                                                                                                                        9}), Params(3))
                            ' New lists are filled here, so ProcessNewFee receives its own List
                            ' instances and not the collections returned by the two Billing
                            ' properties.
                            Dim days As New List(Of Date)
                            ' The second list receives the positive-balance days, and the first
                            ' the negative-balance days. ProcessNewFee receives them in that
                            ' order, negative then positive, after the new payment object.
                            Dim days2 As New List(Of Date)
                            days.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                            days2.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                            ' PlannedPaySize is computed from the subscriber's negative-balance
                            ' and positive-balance days of the last month before the payment joins
                            ' the schedule.
                            SCP.PlannedPaySize = BG_Fee.ProcessNewFee(SCP, days, days2, 0, Nothing, Nothing, 0, True, False, Nothing, False)
                            ' Logged as ClientScheduledPaymentAdd with SCP.GUID and SCP.Comment.
                            ' The entry therefore names the generated payment GUID and the comment
                            ' from dict, or the empty default when dict gives none. The log entry
                            ' comes before the OK reply and before the payment is added to the
                            ' list.
                            WriteActionLog(InitiatorAction.ClientScheduledPaymentAdd, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, SCP.GUID, SCP.Comment)
                            If Not IsNothing(SCP) Then
                                ' The reply is only "OK". The GUID generated for the new payment
                                ' is not returned here. After the Add that follows, it appears in
                                ' the SCHEDULEDPAYING list unless that payment counts as a system
                                ' payment.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                ' The payment is added to ScheduledPaying only after the log entry
                                ' and the OK reply. Nothing is added when CheckPHPkeys rejects the
                                ' keys.
                                Usr.Billing.ScheduledPaying.Add(SCP)
                            End If
                        End If
                    Else
                        ' Sent when either of the two required permissions is missing. The reply
                        ' does not say which one failed, and CashierLogin is its only detail.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' A read-only date. The read sends Usr.Billing.ArchivedDate as it is stored, and the
            ' formatting of the Date in the reply is left to MakePHPanswer.
            Case "ARCHIVEDDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.ArchivedDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        ' ArchivedDate is read-only through this API. Any write, whatever Value
                        ' holds, gets ReadonlyErr.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Unlike the fee fields, this setting needs EditClient rather than ChangeBallance. A
            ' real change does three things beyond the assignment: it calls WaitNewCash, queues a
            ' zero-amount moneys row, and logs ClientEdited.
            Case "AUTOPROMISEPAYMENT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.AutoPromisePay, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        ' EditClient alone guards this write, even though a change also adds a row
                        ' to the moneys table. ChangeBallance is not checked in this branch.
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsNumeric(Value("value")) Then
                                ' Only a real change does anything. Setting the flag to its
                                ' current value runs no WaitNewCash, writes no moneys row and logs
                                ' nothing.
                                If Usr.Billing.AutoPromisePay <> Value("value") Then
                                    Usr.Billing.AutoPromisePay = Value("value")
                                    ' Runs after the flag has been assigned, so WaitNewCash sees
                                    ' the new setting.
                                    WaitNewCash(Usr)
                                    ' The message is picked after the assignment, so it describes
                                    ' the new state, not the old one.
                                    Dim msg = If(Usr.Billing.AutoPromisePay, Core_Base.Strings(1755), Core_Base.Strings(1756))
                                    ' Writes a zero-amount row to moneys, so the flag change shows
                                    ' in the money history next to real payments. actball is the
                                    ' balance at this moment, rounded to two places away from
                                    ' zero, with any comma separator turned into a dot so the SQL
                                    ' literal does not depend on the culture. For example, 12.345
                                    ' becomes "12.35", and -12.345 becomes "-12.35". The message
                                    ' text comes from Core_Base.Strings and depends on the new
                                    ' flag value.
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(Usr.Autorize.MoneyAccountOrShortGUID) & "','" & CStr(DateToUNIXtime2(Now)) & "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(msg) & "','" & (Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero)).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',26, '" & CIND.GUID & "', '0', '0','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                    ' The OK reply is sent only after AddToSQLStack has returned.
                                    ' The moneys row is therefore already queued when the terminal
                                    ' is told the change succeeded.
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    ' The ClientEdited log entry is written in addition to the
                                    ' moneys row above. Both describe the same change, one in the
                                    ' money history and one in the action log.
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' The API name PUBLICOFFERACCEPTED maps to Usr.Billing.OfertaAccepted. Reads need no
            ' permission. Writes need EditClient and a numeric value, and a successful write is
            ' logged as ClientEdited.
            Case "PUBLICOFFERACCEPTED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.OfertaAccepted, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsNumeric(Value("value")) Then
                                ' There is no range check here. Any value that passes IsNumeric,
                                ' such as "5", is handed to the property's implicit conversion as
                                ' it is.
                                Usr.Billing.OfertaAccepted = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' The creation date can be written by a cashier with EditClient. The value must be in
            ' a format GetDateFromWEBformat accepts, and a value it rejects gets Bad_Date.
            Case "CREATIONDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.CreationDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            ' No assignment follows: the parsed date reaches CreationDate only
                            ' through GetDateFromWEBformat's second argument. A value that fails
                            ' to parse leaves it unchanged.
                            If GetDateFromWEBformat(Value("value"), Usr.Billing.CreationDate) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                ' This branch answers an unparsable date with Bad_Date, like
                                ' PAYDATE and the per-service LASTFEEDATE. The fee and credit
                                ' disable dates and the limit start dates answer the same failure
                                ' with Bad_Number.
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' The value comes from Usr.ActiveState, not Usr.Billing like its neighbours. The API
            ' name DAYSTOSTOP maps to the property DaysToStop3.
            Case "DAYSTOSTOP"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' DaysToStop3 is read-only here, and any write gets ReadonlyErr.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.DaysToStop3, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Reads need no permission and always answer GoodAction, either with a GUID or with
            ' the fallback below. Writes need EditClient. IsNumeric is tested before the GUID
            ' lookup, so an interface name sent as text gets Bad_Number, not Not_found.
            Case "DEFAULTINTERFACE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The subscriber stores the interface by name, but the API works in GUIDs.
                        ' Reads map the name to a GUID here, and writes map a GUID back to a name.
                        Dim Interf = FindBallancedInterfaceIndex2(Usr.Autorize.InterfaseName)
                        If Not IsNothing(Interf) Then
                            ' The GUID sent here is the same kind of value a write expects back. A
                            ' terminal can read it, keep it and later write it unchanged.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Interf.GUID, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            ' -1 is returned when the stored name matches no balanced interface.
                            ' It is a normal reply, not an error.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsNumeric(Value("value")) Then
                                ' The incoming value is treated as an interface GUID. An unknown
                                ' GUID gets Not_found, and the stored name is left as it was.
                                Dim Interf = FindBallancedInterfaceIndexFromGUID2(Value("value"))
                                If Not IsNothing(Interf) Then
                                    ' The interface name is stored, not the GUID.
                                    Usr.Autorize.InterfaseName = Interf.InterfaceName
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                Else
                                    ' The same "Interface not found!" text is used by the
                                    ' WAN_INTERFACE branch. A GUID that matches no balanced
                                    ' interface changes nothing.
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' Works on Usr.Billing.WAN_Interface, while DEFAULTINTERFACE works on
            ' Usr.Autorize.InterfaseName. Both use the same two lookups,
            ' FindBallancedInterfaceIndex2 for reads and FindBallancedInterfaceIndexFromGUID2 for
            ' writes, and the same EditClient rule.
            Case "WAN_INTERFACE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' Same name-to-GUID mapping as DEFAULTINTERFACE, applied to the WAN
                        ' interface field.
                        Dim Interf = FindBallancedInterfaceIndex2(Usr.Billing.WAN_Interface)
                        If Not IsNothing(Interf) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Interf.GUID, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            ' The -1 fallback is used here too when the stored WAN name matches no
                            ' balanced interface. It is sent with GoodAction, not as an error.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-1, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            If IsNumeric(Value("value")) Then
                                Dim Interf = FindBallancedInterfaceIndexFromGUID2(Value("value"))
                                If Not IsNothing(Interf) Then
                                    ' The WAN interface is also stored by name.
                                    Usr.Billing.WAN_Interface = Interf.InterfaceName
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' Read-only, served from Usr.Billing.DelayedPayPrevSize. Any write, numeric or not,
            ' gets ReadonlyErr.
            Case "PROMISEPAYMENTPREVSIZE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.DelayedPayPrevSize, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Reads take Usr.Billing.Group.GUID directly, so the subscriber has to have a Group
            ' for the read to be answered. Writes take a group GUID and need EditClient, and the
            ' group must be one of the cashier's linked objects.
            Case "GROUP"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The group is reported by GUID, and writes also take a GUID. SetGroup is
                        ' then called with the group's name.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Group.GUID, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        ' In this branch the value is checked for being numeric before the
                        ' permission test. A non-numeric value gets Bad_Number even from a cashier
                        ' without EditClient.
                        If IsNumeric(Value("value")) Then
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                ' The GUID is first looked up among all groups. The test against
                                ' CIND.LinkedObjects comes after that, and only a group that both
                                ' exists and is linked is applied.
                                Dim GRI = FindGroupIndexFromGUID(Value("value"))
                                If Not IsNothing(GRI) Then
                                    ' A group is accepted only if it is among the cashier's linked
                                    ' objects. An unlinked group and an unknown GUID both give
                                    ' "Group not found!".
                                    If CIND.LinkedObjects.IndexOf(GRI.GUID) > -1 Then
                                        ' SetGroup receives the group's Name with the flags False,
                                        ' False, True. The GUID from the request is used only for
                                        ' the two lookups and is not stored.
                                        Usr.Billing.SetGroup(GRI.Name, False, False, True)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                    End If
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                        End If
                    End If
                    Exit Sub
                End If
            ' Read-only. The value is sent as Usr.Billing.LastCashAdd holds it, and any write gets
            ' ReadonlyErr.
            Case "LASTCASHADD"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.LastCashAdd, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' LASTFEEDATE reads Usr.Billing.FeeDate, and LASTFEEDATE2 below reads
            ' Usr.Billing.LastFeeWriteOff. Only this one can be written, under ChangeBallance, and
            ' the write goes through SetLastFeeDate rather than a direct assignment.
            Case "LASTFEEDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.FeeDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ' The raw value goes to SetLastFeeDate with no date check here. No
                            ' WriteActionLog is written in this branch; SetLastFeeDate is given
                            ' the initiator type and the cashier GUID instead.
                            SetLastFeeDate(Usr, Value("value"), False, InitiatorType.CashierAPI, CIND.GUID, False, Nothing)
                            ' The OK reply follows once SetLastFeeDate has returned. Nothing in
                            ' this branch reads a result from that call, so the reply is the same
                            ' whatever it did with the value.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' The second fee date, read from LastFeeWriteOff. It cannot be written through this
            ' API.
            Case "LASTFEEDATE2"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.LastFeeWriteOff, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' The balance cannot be written through this property. Among the commands in this
            ' method, SETCASH and ADDCASH are the ones that take an amount.
            Case "MONEY"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The balance is converted to Decimal before it goes into the reply.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CDec(Usr.Billing.Money), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Read-only here. SETNEXTTARIFF below is the only branch in this method that assigns
            ' NextTarif, NextTarifChangeDate and NextTariffAtPayTime.
            Case "NEXTTARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.NextTarif, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Read-only. The stored date is the one SETNEXTTARIFF writes from its second
            ' parameter.
            Case "NEXTTARIFFCHANGEDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.NextTarifChangeDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Read-only. The stored value is the one SETNEXTTARIFF writes from its fourth
            ' parameter.
            Case "NEXTTARIFFATPAYTIME"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.NextTariffAtPayTime, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Read-only, served from Usr.Billing.CurrTarifActivated.
            Case "CURRTARIFFACTIVATED"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.CurrTarifActivated, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' The subscriber's personal credit. Writes need ChangeBallance and a numeric value,
            ' like PERSONALFEE.
            Case "PERSONALCREDIT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalCredit, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalCredit = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            Case "PERSONALCREDITALGORITM"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The algorithm enum is sent as its integer value. Writes take the same
                        ' number.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Usr.Billing.PersonalCreditAlgoritm), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                ' Assigning a number to an enum property stores it even when no
                                ' member has that value. Any numeric value that passes IsNumeric
                                ' is therefore accepted here.
                                Usr.Billing.PersonalCreditAlgoritm = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' The API name maps to PersonalCreditPlaneDisable. The read wraps the value in Int,
            ' which drops any fraction toward minus infinity: 2.7 gives 2, and -2.7 gives -3.
            Case "PERSONALCREDITAUTODISABLE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Int(Usr.Billing.PersonalCreditPlaneDisable), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalCreditPlaneDisable = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' Maps to Usr.Billing.PersonalCreditDisableTime. Writes need ChangeBallance and a date
            ' that GetDateFromWEBformat accepts.
            Case "PERSONALCREDITAUTODISABLEDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalCreditDisableTime, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ' The parsed date is written into PersonalCreditDisableTime. A parse
                            ' failure is answered with Bad_Number and leaves it unchanged.
                            If GetDateFromWEBformat(Value("value"), Usr.Billing.PersonalCreditDisableTime) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' Handled like PERSONALCREDITALGORITM: the enum is read as an integer and written from
            ' a numeric value under ChangeBallance. A successful write is also logged as
            ' ClientEdited.
            Case "PERSONALFEEALGORITM"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Usr.Billing.PersonalFeeAlgoritm), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalFeeAlgoritm = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' Maps to Usr.Billing.PersonalFeePlaneDisable. Unlike PERSONALCREDITAUTODISABLE, the
            ' read sends the value without passing it through Int.
            Case "PERSONALFEEAUTODISABLE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFeePlaneDisable, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            If IsNumeric(Value("value")) Then
                                Usr.Billing.PersonalFeePlaneDisable = Value("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' Maps to Usr.Billing.PersonalFeeDisableTime. A successful write is logged as
            ' ClientEdited, and an unparsable date gets Bad_Number.
            Case "PERSONALFEEAUTODISABLEDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.PersonalFeeDisableTime, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ' The parsed date is written into PersonalFeeDisableTime, only on
                            ' success.
                            If GetDateFromWEBformat(Value("value"), Usr.Billing.PersonalFeeDisableTime) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' Read-only, served from Usr.Billing.RemovedDate.
            Case "REMOVEDDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.RemovedDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' The list form keeps CMD_Level at 3, so it accepts a BasePathLevel of at most 4. The
            ' item form raises the level to 5 before its gate. For example,
            ' SCHEDULEDPAYING.12.REMOVE with a BasePathLevel of 6 passes, because 5 <= 5.
            Case "SCHEDULEDPAYING"
                ' An empty Path(4) asks for the list of scheduled payments. A non-empty one
                ' addresses a single payment by GUID.
                If Path(4).Length = 0 Then
                    If BasePathLevel - 1 <= CMD_Level Then
                        ' The reply is built as bracketed text of bare numbers. The GUIDs are
                        ' appended unquoted, so the result reads like a JSON array of numbers.
                        Dim SBD As New System.Text.StringBuilder
                        SBD.Append("[")
                        ' The list is walked from its end, so the reply lists entries in reverse
                        ' of their stored order.
                        For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim scp = Usr.Billing.ScheduledPaying(i)
                            ' Nothing entries and system payments are left out of the list.
                            If Not IsNothing(scp) Then
                                If Not scp.IsSystemPayment Then
                                    SBD.Append(scp.GUID & ",")
                                End If
                            End If
                        Next
                        ' Removes the trailing comma once at least one GUID was written. Stored
                        ' GUIDs 5 and 12 give "[12,5,", which is trimmed to "[12,5]". With no
                        ' entries the buffer is just "[" (length 1), no trim happens, and the
                        ' reply is "[]".
                        If SBD.Length > 2 Then
                            SBD.Length -= 1
                        End If
                        SBD.Append("]")
                        ' The list goes to MakePHPanswer as one string, for example "[12,5]", not
                        ' as a collection.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(SBD.ToString, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        ' Clearing the builder and dropping the reference only let go of it early,
                        ' because the method returns on the next line.
                        SBD.Clear()
                        SBD = Nothing
                        Exit Sub
                    End If
                Else
                    ' A non-numeric Path(4) is rejected as Bad_Number before any lookup.
                    If IsNumeric(Path(4)) Then
                        ' From here on the request is handled at level 5. The level gate then
                        ' allows a BasePathLevel up to 6, and the field name is read from Path(5).
                        CMD_Level = 5
                        If BasePathLevel - 1 <= CMD_Level Then
                            ' Every operation on a single scheduled payment needs ChangeBallance,
                            ' including reads of the item path.
                            If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                ' Path(4) is passed as the GUID text. When no payment matches, the
                                ' reply is Not_found, and no field is looked at.
                                Dim SCP As User.BillingInfo.ScheduledPayingInfo = FindScheduledPayFromGUID(Usr, Path(4))
                                If Not IsNothing(SCP) Then
                                    ' Path(5) picks the field to change, or REMOVE. An unknown
                                    ' field name gets Bad_Path.
                                    Select Case Path(5).ToUpper
                                        Case "COMMENT"
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            ' Edits of a single payment log
                                            ' ClientScheduledPaymentEdit with 0 and
                                            ' Usr.Autorize.Client as the trailing arguments, the
                                            ' same tail used for client edits.
                                            WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                            ' The comment is stored as received, with no type or
                                            ' length check.
                                            SCP.Comment = Value("value")
                                        Case "PAYDATE"
                                            ' The parsed date reaches PayDate only through
                                            ' GetDateFromWEBformat's second argument, and no
                                            ' assignment follows. A date that fails to parse
                                            ' leaves PayDate as it was and gets Bad_Date.
                                            If GetDateFromWEBformat(Value("value"), SCP.PayDate) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Join(Path.ToArray, ".").TrimEnd("."))
                                            End If
                                        Case "PAYSIZE"
                                            If IsNumeric(Value("value")) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                ' The numeric value reaches PaySize through implicit
                                                ' conversion. For example, "150" becomes 150 in
                                                ' PaySize's type.
                                                SCP.PaySize = Value("value")
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                            End If
                                        Case "PERIODTYPE"
                                            If IsNumeric(Value("value")) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                ' Any numeric value is stored. This branch does not
                                                ' check its range.
                                                SCP.PeriodType = Value("value")
                                                WriteActionLog(InitiatorAction.ClientScheduledPaymentEdit, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                            End If
                                        ' REMOVE uses the field slot as a verb, so the path reads
                                        ' SCHEDULEDPAYING.<guid>.REMOVE. Value is not read in this
                                        ' case.
                                        Case "REMOVE"
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            ' The removal is logged as
                                            ' ClientScheduledPaymentRemove before the payment
                                            ' leaves the list.
                                            WriteActionLog(InitiatorAction.ClientScheduledPaymentRemove, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                            ' Removes the exact object found above. The list's
                                            ' other entries and their order are unchanged.
                                            Usr.Billing.ScheduledPaying.Remove(SCP)
                                        ' Any other field name gets Bad_Path. This includes an
                                        ' empty Path(5), as for SCHEDULEDPAYING.12 with nothing
                                        ' after it, because the padding makes Path(5) an empty
                                        ' string.
                                        Case Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
                                    End Select
                                Else
                                    ' Sent when Path(4) is numeric but FindScheduledPayFromGUID
                                    ' finds no matching payment for this subscriber.
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Scheduled pay not found!")
                                End If
                            Else
                                ' Permission is tested before the payment lookup. A cashier
                                ' without ChangeBallance gets this reply whether or not the GUID
                                ' exists.
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                            End If
                            Exit Sub
                        End If
                    Else
                        ' A non-numeric payment segment, as in SCHEDULEDPAYING.abc, is answered
                        ' here. This path has no level gate, so it is answered at any depth.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                        Exit Sub
                    End If
                End If
            ' Groups the daily traffic-limit fields held in Usr.DayTrafLimits. There is no list
            ' form, so DAYLIMITSINFO with an empty Path(4) reaches the inner Case Else and gets
            ' Bad_Path. For example, with BasePathLevel 5 the gate is 5 - 1 = 4 <= 4 and passes,
            ' while 6 fails and drops to the final Unknown path reply.
            Case "DAYLIMITSINFO"
                ' Daily limit fields sit one level below DAYLIMITSINFO, so the gate is raised to 4
                ' before it is tested.
                CMD_Level = 4
                If BasePathLevel - 1 <= CMD_Level Then
                    ' EditClient is needed here even for reads. This differs from the top-level
                    ' properties, which any cashier can read.
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Path(4) names the daily limit field. An unknown name gets Bad_Path
                        ' inside this branch, and Exit Sub still follows.
                        Select Case Path(4).ToUpper
                            ' None of the day-limit writes call WriteActionLog. The traffic
                            ' counter writes pass the initiator and cashier GUID to SetUserTraffic
                            ' instead.
                            Case "BLOCKONZERO"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.BlockOnZero, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.BlockOnZero = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "CURDAYSTART"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.CurDayStart, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    ' The parsed date is written straight into CurDayStart through
                                    ' the second argument. A value that fails to parse leaves it
                                    ' unchanged and is answered with Bad_Number.
                                    If GetDateFromWEBformat(Value("value"), Usr.DayTrafLimits.CurDayStart) Then
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "CURDAYTRAFFICINCOMING"
                                If IsNothing(Value) Then
                                    ' The incoming day counter is CurDayTraffic, which has no In
                                    ' suffix, and the outgoing one is CurDayTrafficOut. The API
                                    ' names add INCOMING and OUTGOING.
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.CurDayTraffic, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        ' SetUserTraffic always takes all six counters in this
                                        ' order: day in, day out, month in, month out, total in,
                                        ' total out. Only the incoming day counter gets the new
                                        ' value. The other five are passed back at their current
                                        ' values, so they stay as they are. Keep the positions
                                        ' when editing any of these calls.
                                        SetUserTraffic(Usr, CDec(Value("value")), Usr.DayTrafLimits.CurDayTrafficOut, _
                                                       Usr.MonthTrafLimits.CurMonthTraffic, _
                                                       Usr.MonthTrafLimits.CurMonthTrafficOut, _
                                                       Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "CURDAYTRAFFICOUTGOING"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.CurDayTrafficOut, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        ' Same six-counter call as above. Only the second
                                        ' position, day outgoing traffic, carries the new value.
                                        SetUserTraffic(Usr, Usr.DayTrafLimits.CurDayTraffic, CDec(Value("value")), _
                                                       Usr.MonthTrafLimits.CurMonthTraffic, _
                                                       Usr.MonthTrafLimits.CurMonthTrafficOut, _
                                                       Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' Unlike the traffic counters, the maximum is assigned directly rather
                            ' than through SetUserTraffic.
                            Case "MAXDAYTRAFFIC"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MaxDayTraffic, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MaxDayTraffic = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' The API's input and output names map to Rx and Tx properties:
                            ' MININPUTLIMIT is MinimumLimitRx, and MINOUTPUTLIMIT is
                            ' MinimumLimitTx.
                            Case "MININPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinimumLimitRx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinimumLimitRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "MINOUTPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinimumLimitTx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinimumLimitTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' Maps to MinStepedPriority, a separate property from StepPriority
                            ' below.
                            Case "MINPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinStepedPriority, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinStepedPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' STEPINPUTSPEED maps to MinStepedRx, and STEPOUTPUTSPEED below maps
                            ' to MinStepedTx.
                            Case "STEPINPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinStepedRx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinStepedRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "STEPOUTPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.MinStepedTx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.MinStepedTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' Maps to DayTrafLimits.StepPriority. Writes are numeric and are not
                            ' logged.
                            Case "STEPPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.StepPriority, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.DayTrafLimits.StepPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "TRAFLIMACTIVE"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.DayTrafLimits.TrafLimActive, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    ' TrafLimActive is read-only through this API. Any write gets
                                    ' ReadonlyErr.
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                                End If
                            ' An unknown day-limit name, or none at all, gets Bad_Path here. The
                            ' Exit Sub after the inner Select still runs, so no second reply
                            ' follows.
                            Case Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
                        End Select
                    Else
                        ' Sent for reads too, because EditClient is tested before the field name
                        ' is even looked at.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' The same shape as DAYLIMITSINFO, acting on Usr.MonthTrafLimits. It has the same
            ' twelve names plus one more writable field, RESETTRAFFICON1STDAYINMONTH.
            Case "MONTHLIMITSINFO"
                ' Monthly limit fields also sit at level 4 under MONTHLIMITSINFO.
                CMD_Level = 4
                If BasePathLevel - 1 <= CMD_Level Then
                    ' As with the daily limits, even reads of the monthly fields need EditClient.
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Select Case Path(4).ToUpper

                            Case "BLOCKONZERO"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.BlockOnZero, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.BlockOnZero = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "CURMONTHSTART"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.CurMonthStart, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    ' CurMonthStart is written through the second argument, only
                                    ' when parsing succeeds. A failure is answered with
                                    ' Bad_Number.
                                    If GetDateFromWEBformat(Value("value"), Usr.MonthTrafLimits.CurMonthStart) Then
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' Uses the same six-counter SetUserTraffic call as the day counters.
                            ' The current day values are passed back unchanged.
                            Case "CURMONTHTRAFFICINCOMING"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.CurMonthTraffic, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        ' Six-counter call with only the third position, month
                                        ' incoming traffic, replaced by the new value.
                                        SetUserTraffic(Usr, Usr.DayTrafLimits.CurDayTraffic, Usr.DayTrafLimits.CurDayTrafficOut, CDec(Value("value")), Usr.MonthTrafLimits.CurMonthTrafficOut, Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "CURMONTHTRAFFICOUTGOING"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.CurMonthTrafficOut, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        ' Six-counter call with only the fourth position, month
                                        ' outgoing traffic, replaced by the new value.
                                        SetUserTraffic(Usr, Usr.DayTrafLimits.CurDayTraffic, Usr.DayTrafLimits.CurDayTrafficOut, Usr.MonthTrafLimits.CurMonthTraffic, CDec(Value("value")), Usr.Billing.Traffic, Usr.Billing.TrafficOut, InitiatorType.CashierAPI, CIND.GUID)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' Assigned directly, like MAXDAYTRAFFIC, with no SetUserTraffic call
                            ' and no log entry.
                            Case "MAXMONTHTRAFFIC"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MaxMonthTraffic, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MaxMonthTraffic = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "MININPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinimumLimitRx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinimumLimitRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "MINOUTPUTLIMIT"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinimumLimitTx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinimumLimitTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "MINPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinStepedPriority, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinStepedPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "STEPINPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinStepedRx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinStepedRx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "STEPOUTPUTSPEED"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.MinStepedTx, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.MinStepedTx = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            Case "STEPPRIORITY"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.StepPriority, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.StepPriority = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' Read-only, like the daily TRAFLIMACTIVE.
                            Case "TRAFLIMACTIVE"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.TrafLimActive, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                                End If
                            ' A field only the month group has. It is written like the other
                            ' numeric limit fields, with no log entry.
                            Case "RESETTRAFFICON1STDAYINMONTH"
                                If IsNothing(Value) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.MonthTrafLimits.ResetTrafficOn1stDayInMonth, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    If IsNumeric(Value("value")) Then
                                        Usr.MonthTrafLimits.ResetTrafficOn1stDayInMonth = Value("value")
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                    End If
                                End If
                            ' An unknown month-limit name, or an empty one, gets Bad_Path.
                            Case Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
                        End Select
                    Else
                        ' EditClient is also needed for reads of the monthly fields.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' The list form returns the subscriber's service GUIDs. The item form,
            ' SERVICES.<guid>.<field>, reads or edits one service and needs ProcessServices.
            Case "SERVICES"
                ' An empty Path(4) lists the subscriber's services. A numeric one addresses a
                ' single service.
                If Path(4).Length = 0 Then
                    If BasePathLevel - 1 <= CMD_Level Then
                        ' Unlike the SCHEDULEDPAYING list, this list form tells a write from a
                        ' read and answers a write with ReadonlyErr.
                        If IsNothing(Value) Then
                            Dim SBD As New System.Text.StringBuilder
                            SBD.Append("[")
                            ' Services are listed in reverse of their stored order, each by
                            ' DstGUID.
                            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                                ' Every entry is listed. There is no filter here like the Nothing
                                ' and system-payment tests of the scheduled-payment list.
                                Dim cs = Usr.Billing.CurServices(i)
                                SBD.Append(cs.DstGUID & ",")
                            Next
                            ' Promised payment, turbo and reservation are not in CurServices. When
                            ' active, their GUIDs are added after the regular services in this
                            ' order: delayed fee, turbo, reservation parent. For example, services
                            ' 3 and 8 with an active turbo whose GUID is 40 give "[8,3,40]".
                            If IsPromisedPay(Usr, 0, False, False) Then
                                SBD.Append(Usr.Billing.DelayedFeeGUID & ",")
                            End If
                            If IsTurbo(Usr, 0) Then
                                SBD.Append(Usr.Billing.TurboGUID & ",")
                            End If
                            If IsReserving(Usr, 0) Then
                                SBD.Append(Usr.Billing.ReservingParentGUID & ",")
                            End If
                            ' Drops the trailing comma. The list holds no entries when the buffer
                            ' is still just "[".
                            If SBD.Length > 2 Then
                                SBD.Length -= 1
                            End If
                            SBD.Append("]")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(SBD.ToString, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            SBD.Clear()
                            SBD = Nothing
                        Else
                            ' The service list cannot be written. Services are changed through
                            ' ADDSERVICE and REMOVESERVICE.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                        End If
                        Exit Sub
                    End If
                Else
                    ' A non-numeric service segment skips to the Bad_Number reply at the end of
                    ' this branch, with no level gate.
                    If IsNumeric(Path(4)) Then
                        ' Per-service fields are handled at level 5, with the field name in
                        ' Path(5).
                        CMD_Level = 5
                        If BasePathLevel - 1 <= CMD_Level Then
                            ' ProcessServices is needed for any access to a single service, reads
                            ' included.
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                ' The match is made against the subscriber's current service
                                ' handlers. ADDSERVICE and REMOVESERVICE use the same lookup to
                                ' decide whether the subscriber already has a service.
                                Dim CS As CurServiceInfo = FindServiceHandlerFromGUID(Usr, Path(4))
                                If Not IsNothing(CS) Then
                                    Select Case Path(5).ToUpper
                                        ' The service's own fee date, separate from the
                                        ' subscriber-level LASTFEEDATE. Reads need only
                                        ' ProcessServices.
                                        Case "LASTFEEDATE"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CS.LastFeeDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                ' Changing a service's fee date needs ChangeBallance
                                                ' in addition to ProcessServices.
                                                If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                    ' The parsed date is written straight into
                                                    ' CS.LastFeeDate. A parse failure leaves it
                                                    ' unchanged and gets Bad_Date.
                                                    If GetDateFromWEBformat(Value("value"), CS.LastFeeDate) Then
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                        ' This log call passes four arguments, while the
                                                        ' ClientEdited entries pass six.
                                                        WriteActionLog(InitiatorAction.ClientSetServiceFeeDate, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID)
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Join(Path.ToArray, ".").TrimEnd("."))
                                                    End If
                                                Else
                                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                                                End If
                                            End If
                                        ' Maps to CS.CurPays and is read-only.
                                        Case "PAYSCOUNT"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CS.CurPays, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                                            End If
                                        ' The read-only start date of this service. It is separate
                                        ' from the subscriber-level STARTDATE, which lives on
                                        ' Usr.Autorize.
                                        Case "STARTDATE"
                                            If IsNothing(Value) Then
                                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CS.StartDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                            Else
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                                            End If
                                        ' The service has its own copies of the personal-fee
                                        ' fields. The five cases from here on mirror the
                                        ' subscriber-level cases of the same names but act on CS.
                                        Case "PERSONALFEEDISABLEATTARIFFCHANGED"
                                            ' This repeats the level test made above with the same
                                            ' CMD_Level, so it always passes here.
                                            If BasePathLevel - 1 <= CMD_Level Then
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CS.PersonalFeeDisableAtTariffChanged, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsNumeric(Value("value")) Then
                                                            CS.PersonalFeeDisableAtTariffChanged = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        Case "PERSONALFEEAUTODISABLEDATE"
                                            If BasePathLevel - 1 <= CMD_Level Then
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CS.PersonalFeeDisableTime, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        ' The parsed date is written straight into the
                                                        ' service's PersonalFeeDisableTime, only when
                                                        ' parsing succeeds.
                                                        If GetDateFromWEBformat(Value("value"), CS.PersonalFeeDisableTime) Then
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        Case "PERSONALFEEALGORITM"
                                            If BasePathLevel - 1 <= CMD_Level Then
                                                If IsNothing(Value) Then
                                                    ' The service's fee algorithm is sent as its integer
                                                    ' enum value.
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(CS.PersonalFeeAlgoritm), Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsNumeric(Value("value")) Then
                                                            CS.PersonalFeeAlgoritm = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        Case "PERSONALFEEAUTODISABLE"
                                            If BasePathLevel - 1 <= CMD_Level Then
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CS.PersonalFeePlaneDisable, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsNumeric(Value("value")) Then
                                                            CS.PersonalFeePlaneDisable = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        Case "PERSONALFEE"
                                            If BasePathLevel - 1 <= CMD_Level Then
                                                If IsNothing(Value) Then
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CS.PersonalFee, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                Else
                                                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                                                        If IsNumeric(Value("value")) Then
                                                            ' The personal fee of this one service is changed,
                                                            ' not the subscriber-level PersonalFee.
                                                            CS.PersonalFee = Value("value")
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                                        End If
                                                    Else
                                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                                                    End If
                                                End If
                                            End If
                                        ' An unknown service field, or an empty Path(5), gets
                                        ' Bad_Path.
                                        Case Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
                                    End Select
                                Else
                                    ' Sent when the service GUID is numeric but the subscriber has
                                    ' no handler for it.
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Service not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                            End If
                            Exit Sub
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                        Exit Sub
                    End If
                End If
            ' Read-only, served from Usr.Billing.SpentMoney.
            Case "SPENTMONEY"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.SpentMoney, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' The subscriber-level start date, held in Usr.Autorize rather than Usr.Billing.
            ' Writes need ChangeBallance.
            Case "STARTDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Autorize.StartDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ' The start date needs ChangeBallance, not EditClient. The parsed date
                            ' is written straight into StartDate.
                            If GetDateFromWEBformat(Value("value"), Usr.Autorize.StartDate) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' The stop date is also held in Usr.Autorize and needs ChangeBallance to write.
            Case "STOPDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Autorize.StopDate, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ' The stop date follows the same rules as the start date above.
                            If GetDateFromWEBformat(Value("value"), Usr.Autorize.StopDate) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            ' A different field from STARTDATE: this one reads Usr.Billing.StartedDate2 and cannot
            ' be written.
            Case "STARTEDDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.StartedDate2, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' A different field from STOPDATE: this one reads Usr.Billing.StopedDate2 and cannot
            ' be written.
            Case "STOPEDDATE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.StopedDate2, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' Reads need no permission. Writes need EditClient and store the value directly,
            ' whatever its type.
            Case "MONEYACCOUNT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.MoneyAccount, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            ' The money account is stored as received, with no format check.
                            Usr.Billing.MoneyAccount = Value("value")
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                        End If
                    End If
                    Exit Sub
                End If
            Case "TARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If IsNothing(Value) Then
                        ' The tariff is reported by GUID. Changing it goes through SETTARIFF or
                        ' SETNEXTTARIFF.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Tarif.GUID, Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."))
                    End If
                    Exit Sub
                End If
            ' An action command. Like ADDSCHEDULEDPAYING, it ignores Value and reads its arguments
            ' from dict. It needs EditClient, and the tariff must be one of the cashier's linked
            ' objects.
            Case "SETTARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Element 0 is the tariff GUID and element 1 a flag with a default of
                        ' True. CheckPHPkeys is called with a count of 1.
                        Dim Params() = {0, True}
                        If SBG.CheckPHPkeys(PHPterminl, 1, Params, dict) Then
                            ' The tariff is found by GUID in the global list. SetTarif is then
                            ' given its Name, not the GUID.
                            Dim TI = FindTarifIndexFromGUID(Params(0))
                            If Not IsNothing(TI) Then
                                ' The tariff has to be one of the cashier's linked objects. A
                                ' tariff outside that set gets the same Not_found reply as one
                                ' that does not exist.
                                If CIND.LinkedObjects.IndexOf(TI.GUID) >= 0 Then
                                    ' The initiator is stored before SetTarif runs. Anything
                                    ' SetTarif reads from ChangeTariffInitiator will therefore
                                    ' name this cashier.
                                    Usr.Billing.ChangeTariffInitiator = CIND.GUID
                                    ' The second argument is the inverse of Params(1). With the
                                    ' default of True, SetTarif receives False there.
                                    Usr.Billing.SetTarif(TI.Name, Not Params(1), False, False, False, False, False, False, False, True, False, False)
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                            End If
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Needs ChangeBallance. The amount and the options come from dict through
            ' CheckPHPkeys, and Value is not read.
            Case "ADDCASH"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        ' Elements in order: amount, comment text, two flags with a default of
                        ' False, and one flag with a default of True. Only one key is passed as
                        ' the count to CheckPHPkeys.
                        Dim Params() = {0, "", False, False, True}
                        If SBG.CheckPHPkeys(PHPterminl, 1, Params, dict) Then
                            ' The arguments do not follow the array order. The two False flags (2
                            ' and 3) come right after the amount, the comment (1) comes fifth, and
                            ' element 4 is passed inverted. With the defaults, that position
                            ' receives False.
                            AddCash(Usr, Params(0), Params(2), Params(3), Params(1), True, CIND, Not Params(4), -1, True)
                            ' The reply is "OK" whatever AddCash did, because its result is not
                            ' read here.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Needs ChangeBallance, like ADDCASH. It uses the same five-element defaults and the
            ' same key count of 1 for CheckPHPkeys.
            Case "ADDDAYS"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim Params() = {0, "", False, False, True}
                        If SBG.CheckPHPkeys(PHPterminl, 1, Params, dict) Then
                            ' AddDays uses the same five-element array as ADDCASH, with a
                            ' different mapping. Element 4 comes before element 3 and is passed as
                            ' it is, not inverted. The comment text comes ninth.
                            AddDays(Usr, Params(0), Params(2), Params(4), Params(3), True, True, True, Params(1), CIND, False)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Takes the service GUID from Value, not from dict. It needs ProcessServices.
            Case "ADDSERVICE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        ' ADDSERVICE has no read form. A missing Value gets Invalid_data.
                        If IsNothing(Value) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Join(Path.ToArray, ".").TrimEnd("."), "Service ID not set!")
                        Else
                            If IsNumeric(Value("value")) Then
                                ' The service must exist in the global service list before the
                                ' subscriber's own handlers are checked.
                                Dim SI = FindServiceIndexFromGUID(Value("value"))
                                If Not IsNothing(SI) Then
                                    ' The handler lookup uses SI.GUID, taken from the global entry
                                    ' found above, rather than the raw request text.
                                    Dim CUS = FindServiceHandlerFromGUID(Usr, SI.GUID)
                                    ' A service the subscriber already has is not enabled again.
                                    ' That case gets Already_processed.
                                    If IsNothing(CUS) Then
                                        ' ProcessServiceEnable receives the CashierAPI initiator
                                        ' and the cashier GUID. This branch writes no
                                        ' WriteActionLog entry of its own.
                                        ProcessServiceEnable(SI, Usr, False, True, InitiatorType.CashierAPI, CIND.GUID, False, 0, False, 0, Nothing)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "The service was activated earlier!")
                                    End If
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Service not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' The mirror of ADDSERVICE. It has the same permission, the same Value key and the
            ' same two lookups, but the test on the subscriber's handler is the opposite.
            Case "REMOVESERVICE"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        If IsNothing(Value) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Invalid_data, Join(Path.ToArray, ".").TrimEnd("."), "Service ID not set!")
                        Else
                            If IsNumeric(Value("value")) Then
                                Dim SI = FindServiceIndexFromGUID(Value("value"))
                                If Not IsNothing(SI) Then
                                    Dim CUS = FindServiceHandlerFromGUID(Usr, SI.GUID)
                                    ' Only a service the subscriber has can be disabled. Otherwise
                                    ' the reply is Already_processed.
                                    If Not IsNothing(CUS) Then
                                        ProcessServiceDisable(SI, Usr, False, True, InitiatorType.CashierAPI, CIND.GUID, False, False, False, False)
                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                                    Else
                                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "The service is not used by the client!")
                                    End If
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Service not found!")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                            End If
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Needs PromisePayment, the permission shared by all the promised-payment,
            ' temporary-access, reservation and turbo commands below. It takes no arguments.
            Case "RESETPROMISEDPAYMENTCOUNTER"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        ' Clears the stored start used for the promised-payment count. If the
                        ' field is a Date, Nothing sets it to Date's default value.
                        Usr.Billing.RealDelayedPayPrevStart = Nothing
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Takes no arguments, so Value and dict are not read. Either EditClient or
            ' ChangeBallance is enough.
            Case "RETURNFROMARCHIVE"
                If BasePathLevel - 1 <= CMD_Level Then
                    ' Either permission is enough. Or evaluates both checks.
                    If CIND.CheckPermission(CashierPermission.EditClient) Or CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        ' Only subscribers on an archive tariff can be returned. Others get
                        ' Already_processed.
                        If Usr.Billing.Tarif.Archive Then
                            RemoveFromArchive(Usr, False, InitiatorType.CashierAPI, CIND.GUID)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Client not archived!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Takes no arguments. The current tariff's ThisIsBlocker flag decides whether anything
            ' is done.
            Case "RETURNFROMBLOCKTARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Or CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        ' Only subscribers on a blocking tariff can be taken off it.
                        If Usr.Billing.Tarif.ThisIsBlocker Then
                            RemoveFromBlockTarif(Usr, InitiatorType.Cashier, CIND.GUID)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Client is not on a blocking tariff!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Unlike ADDCASH, SETCASH passes the amount and the comment straight through in array
            ' order: element 0 second and element 1 last.
            Case "SETCASH"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        ' Both keys, the amount and the comment text, are counted in the call to
                        ' CheckPHPkeys.
                        Dim Params() = {0, ""}
                        If SBG.CheckPHPkeys(PHPterminl, 2, Params, dict) Then
                            SetCash(Usr, Params(0), True, CIND, Params(1))
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Needs ChangeBallance, while SETTARIFF needs EditClient. Its arguments come from
            ' dict, not from Value.
            Case "SETNEXTTARIFF"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        ' Elements: tariff GUID, change date with a default of one day after the
                        ' request, and two flags. Two keys are counted.
                        Dim Params() = {0, Now.AddDays(1), True, False}
                        If SBG.CheckPHPkeys(PHPterminl, 2, Params, dict) Then
                            ' The GUID stored below is TI.GUID, taken from this lookup.
                            Dim TI = FindTarifIndexFromGUID(Params(0))
                            If Not IsNothing(TI) Then
                                ' The log entry is written before the four fields are set. If an
                                ' assignment threw, the log would already name the change.
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client)
                                ' The next tariff is stored by GUID. The change takes effect
                                ' later, through the stored date or the pay-time flag.
                                Usr.Billing.NextTarif = TI.GUID
                                ' Params(1) keeps its default of tomorrow unless CheckPHPkeys
                                ' supplies a date.
                                Usr.Billing.NextTarifChangeDate = Params(1)
                                ' With the defaults, PayWithAdminsChangeTarif becomes True and
                                ' NextTariffAtPayTime becomes False.
                                Usr.Billing.PayWithAdminsChangeTarif = Params(2)
                                Usr.Billing.NextTariffAtPayTime = Params(3)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                            End If
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Takes no arguments. Both refusals use Already_processed, so only the text tells them
            ' apart.
            Case "STARTTEMPORARYACCESS"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        ' Temporary access is available only while the subscriber is on an archive
                        ' tariff.
                        If Usr.Billing.Tarif.Archive Then
                            ' A second start while access is active is refused.
                            If Not IsFriendlyAccess(Usr) Then
                                StartFriendlyAccess(Usr, True, CIND.GUID, InitiatorType.CashierAPI)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Temporary access already actived!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Client not archived!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            Case "STOPTEMPORARYACCESS"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        ' Stopping also needs the archive tariff. On any other tariff the reply is
                        ' "Client not archived!", whatever the access state.
                        If Usr.Billing.Tarif.Archive Then
                            If IsFriendlyAccess(Usr) Then
                                StopFriendlyAccess(Usr, True, CIND.GUID, InitiatorType.CashierAPI, False)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Temporary access now not actived!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Client not archived!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Unlike ADDCASH, this command takes its optional argument from Value rather than
            ' dict. Without a Value, the tariff's own delayed-fee entry is used.
            Case "STARTPROMISEDPAYMENT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim PAYA = Usr.Billing.Tarif.DelayedFee
                        Dim PAYAid As Long = 0
                        ' The tariff's own delayed-fee entry is the default. If the tariff has
                        ' none, the id stays 0 and is still looked up below.
                        If Not IsNothing(PAYA) Then PAYAid = PAYA.GUID
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then
                                ' A value in the request replaces the tariff default. Assigning it
                                ' to a Long rounds a fractional number, with halves going to the
                                ' even neighbour: "2.5" becomes 2.
                                PAYAid = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                Exit Sub
                            End If
                        End If
                        ' The existence check comes before the active-state test. An unknown id
                        ' gets Not_found even while a promised payment is running.
                        Dim PAYAx = FindDelayedPayFromGUID(PAYAid)
                        If Not IsNothing(PAYAx) Then
                            ' A second promised payment cannot start while one is active. That
                            ' case gets Already_processed.
                            If Not IsPromisedPay(Usr, 0, False, False) Then
                                ' The "*" argument and the flags are fixed. Only the id, the
                                ' cashier GUID and the initiator change from request to request.
                                StartPromisePay(Usr, "*", True, PAYAid, False, False, CIND.GUID, InitiatorType.CashierAPI, 0, False)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Promised payment already actived!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Promised payment not found!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Value is optional and carries only the Forced flag. Stopping needs an active
            ' promised payment.
            Case "STOPPROMISEDPAYMENT"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim Forced As Boolean = False
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then
                                ' Any numeric value converts to a Boolean: "0" gives False, and
                                ' any other number, such as "2", gives True. With no value, Forced
                                ' stays False.
                                Forced = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                Exit Sub
                            End If
                        End If
                        ' Stopping is refused when no promised payment is running.
                        If IsPromisedPay(Usr, 0, False, False) Then
                            ' Forced, passed as the second argument, is the only input that comes
                            ' from the request.
                            StopPromisePay(Usr, Forced, True, CIND.GUID, InitiatorType.CashierAPI)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Promised payment not actived!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' The same shape as STARTPROMISEDPAYMENT: the tariff's default id, an optional numeric
            ' override from Value, a lookup, and then a test that nothing is already active.
            Case "STARTRESERVATION"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim RESA = Usr.Billing.Tarif.Reserving
                        Dim RESAid As Long = 0
                        ' The tariff's own reservation entry is the default. A numeric value in
                        ' the request replaces it.
                        If Not IsNothing(RESA) Then RESAid = RESA.GUID
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then
                                ' Converted to Long in the same way as the promised-payment id, so
                                ' fractions are rounded.
                                RESAid = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                Exit Sub
                            End If
                        End If
                        ' As in STARTPROMISEDPAYMENT, the existence check comes before the
                        ' active-state check.
                        Dim PAYAx = FindReservationFromGUID(RESAid)
                        If Not IsNothing(PAYAx) Then
                            ' Only one reservation can be active. A repeated start gets
                            ' Already_processed.
                            If Not IsReserving(Usr, 0) Then
                                ' StartReservation receives the id, not the entry found above.
                                StartReservation(Usr, RESAid, CIND.GUID, InitiatorType.CashierAPI)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Line reservation already actived!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Line reservation payment not found!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' Takes no arguments. The refusal is tested first, the reverse of the order in the
            ' start commands.
            Case "STOPRESERVATION"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        ' Stopping needs an active reservation. Otherwise the reply is
                        ' Already_processed.
                        If Not IsReserving(Usr, 0) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Line reservation not actived!")
                        Else
                            StopReservation(Usr, CIND.GUID, InitiatorType.CashierAPI)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' The same shape as STARTRESERVATION, using the tariff's Turbo entry as the default
            ' id.
            Case "STARTTURBO"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        Dim TA = Usr.Billing.Tarif.Turbo
                        Dim TaID As Long = 0
                        ' The tariff's own turbo entry is the default, and the request value
                        ' overrides it.
                        If Not IsNothing(TA) Then TaID = TA.GUID
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then
                                TaID = Value("value")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."))
                                Exit Sub
                            End If
                        End If
                        ' The turbo id is checked before the active-state test, as in the other
                        ' start commands.
                        Dim TAx = FindTurboFromGUID(TaID)
                        If Not IsNothing(TAx) Then
                            ' Turbo is started only when it is not already running.
                            If Not IsTurbo(Usr, 0) Then
                                ' StartTurbo receives "*" and True as fixed arguments, like the
                                ' "*" passed to StartPromisePay.
                                StartTurbo(Usr, "*", TaID, CIND.GUID, InitiatorType.CashierAPI, True)
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Turbo mode already actived!")
                            End If
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Line reservation payment not found!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
            ' The same shape as STOPRESERVATION, using IsTurbo and StopTurbo.
            Case "STOPTURBO"
                If BasePathLevel - 1 <= CMD_Level Then
                    If CIND.CheckPermission(CashierPermission.PromisePayment) Then
                        ' Stopping needs turbo to be active.
                        If Not IsTurbo(Usr, 0) Then
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Already_processed, Join(Path.ToArray, ".").TrimEnd("."), "Turbo mode not actived!")
                        Else
                            StopTurbo(Usr, CIND.GUID, InitiatorType.CashierAPI)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), ServiceBG.PHP_State.GoodAction), False)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), CIND.CashierLogin)
                    End If
                    Exit Sub
                End If
        End Select
        ' Reached in two cases: Path(3) matched no Case, or a Case's level test failed and skipped
        ' its Exit Sub. A request with more segments than a property allows therefore gets
        ' Bad_Path, the same as an unknown name.
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
    End Sub
End Module
End Namespace
