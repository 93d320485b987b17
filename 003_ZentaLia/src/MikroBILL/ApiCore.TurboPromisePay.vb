' Script-callable API functions. Each one takes the raw string arguments handed over by a
' ScriptEngine, usually resolves a client by name with FindUSRindex2 after trimming spaces and
' double quotes, and then reads or changes that client. Functions that change a client write an
' action log entry tagged with the engine's GUID and InitiatorType.Script, and several then queue
' a TriggerActionInfo on MyParams.TriggerActions so that follow-up processing runs later. The
' turbo and promised-pay functions report start and stop times through ReturnDate, or delegate to
' StartTurbo, StopTurbo, StartPromisePay and StopPromisePay. Alerts are not shown directly; they
' become commands appended to the CMD_Stack of connected terminals.
Option Strict Off
Option Explicit On

Imports MikroBILL.FindIndexCore
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading.Thread
Imports System.Net.Sockets
Imports Newtonsoft.Json
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports MySqlConnector
Imports Renci.SshNet


Namespace ZentaLia
Partial Module ApiCore
    ''' <summary>
    ''' Runs a regular expression over the first argument and returns "True" or "False" as text,
    ''' depending on whether it found at least one match. The second argument is the pattern with
    ''' its surrounding quotes stripped. The optional third and fourth arguments name script
    ''' variables, which are picked up only when they currently hold an array. Any exception,
    ''' including one from the late-bound COM object, is swallowed and gives "False".
    ''' </summary>
    Function API_RegExpExecute(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 1 Then
                    Dim BuferIndex As Object = Nothing
                    Dim BuferIndex2 As Object = Nothing
                    If Params.Length > 2 Then
                        Dim TempIndex As VariablesInfo = GetVariable(Params(2).Trim(" "c), SE)
                        If Not IsNothing(TempIndex) Then
                            If Not IsNothing(TempIndex.Value) Then
                                If TypeOf TempIndex.Value Is Array Then BuferIndex = TempIndex.Value
                            End If
                        End If
                    End If
                    If Params.Length > 3 Then
                        Dim TempIndex As VariablesInfo = GetVariable(Params(3).Trim(" "c), SE)
                        If Not IsNothing(TempIndex) Then
                            If Not IsNothing(TempIndex.Value) Then
                                If TypeOf TempIndex.Value Is Array Then BuferIndex2 = TempIndex.Value
                            End If
                        End If
                    End If
                    ' The VBScript.RegExp COM object is late-bound, which relies on Option Strict
                    ' Off, so Pattern, Global and Execute are resolved at run time. Global = True
                    ' makes Execute return every match rather than only the first.
                    Dim regEx As Object = CreateObject("VBScript.RegExp")
                    regEx.Pattern = Params(1).Trim(""""c)
                    regEx.Global = True

                    GetVal(Params(0))

                    Dim s As Object = regEx.Execute(Params(0))
                    Dim sbuf As New List(Of String)
                    Dim sbuf2 As New List(Of String)
                    ' Collects the text of each match and its zero-based FirstIndex. For example,
                    ' the pattern \d+ on "a12b3" gives the values 12 and 3 with the offsets 1 and
                    ' 4. A failure while reading an offset is ignored, so the offset list can end
                    ' up shorter than the value list.
                    For i = 0 To s.Count - 1
                        sbuf.Add(s.Item(i).Value)
                        Try
                            sbuf2.Add(s.Item(i).FirstIndex)
                        Catch ex As Exception
                        End Try
                    Next

                    If Not IsNothing(BuferIndex) Then
                        BuferIndex = sbuf.ToArray
                    End If
                    If Not IsNothing(BuferIndex2) Then
                        BuferIndex2 = sbuf2.ToArray
                    End If
                    Return (sbuf.Count > 0)
                End If
            End If
        Catch ex As Exception

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Delivers a message to operator terminals. The placeholders #chr10# and #chr13# become LF and
    ''' CR, and a NUL character becomes NewLineConst.
    ''' </summary>
    Function API_Alert(Params() As String, SE As ScriptEngine) As Boolean
        GetVal(Params(0))

        Dim tstr2 As String = Params(0).Replace("#chr10#", Chr(10)).Replace("#chr13#", Chr(13)).Replace(Chr(0), NewLineConst)

        ' With remote alerts enabled and a bound terminal, the message is wrapped as a WAITER
        ' command addressed to the engine's WaiterID, with the text in the seventh argument slot.
        ' With only a bound terminal, it becomes an ALERT_GOOD command for that terminal.
        ' Otherwise every entry in ConnectedTerminals receives its own ALERT_GOOD command.
        ' Commands are only queued here, never sent.
        If Not IsNothing(SE.RemoteAlerts) And Not IsNothing(SE.ConnectedTerminal) Then
            Dim sb2 As New StringBuilder
            AddArgsToString(sb2, {SE.WaiterID, "0", "", "0", "", "0", tstr2, "0", "0", "M"})
            Dim n As New ConnectedTerminalInfo.ActionCommand("WAITER" & Chr(1) & sb2.ToString, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, SE.WaiterID, False)
            If Not IsNothing(n) Then SE.ConnectedTerminal.CMD_Stack.Add(n)
        Else
            If Not IsNothing(SE.ConnectedTerminal) Then
                Dim n As New ConnectedTerminalInfo.ActionCommand("ALERT_GOOD" & Chr(1) & tstr2, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(n) Then SE.ConnectedTerminal.CMD_Stack.Add(n)
            Else
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Dim info As ConnectedTerminalInfo = ConnectedTerminals(i)
                    Dim n As New ConnectedTerminalInfo.ActionCommand("ALERT_GOOD" & Chr(1) & tstr2, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                    If Not IsNothing(n) AndAlso Not IsNothing(info) Then info.CMD_Stack.Add(n)
                Next
            End If
        End If

        Return """"""
    End Function

    ''' <summary>
    ''' Overwrites a client's contract, second name field, passport, address, mobile phone and mail
    ''' from arguments 1 to 6, so at least seven arguments are required. It returns False when the
    ''' client is not found.
    ''' </summary>
    Function API_SetPersonalInfo(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 6 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then
                    ' The edit is logged before any field changes, using the client's identifiers
                    ' as they were before the edit.
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tempuser.Autorize.ShortGUID, 0, tempuser.Autorize.Client, "", "")

                    tempuser.PersonalInfo.Contract = Params(1)
                    tempuser.PersonalInfo.FIO2 = Params(2)
                    tempuser.PersonalInfo.Passport = Params(3)
                    tempuser.PersonalInfo.Address = Params(4)
                    ' Address components are derived from the new address right away, so they
                    ' always match the address just stored.
                    SetAddressComponents(tempuser, tempuser.PersonalInfo.Address)
                    tempuser.PersonalInfo.MobileTel = Params(5)
                    tempuser.PersonalInfo.Mail = Params(6)

                    MyParams.TriggerActions.Add(New TriggerActionInfo(tempuser, TriggerAction.Edited, {False, True, True, True}))

                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Creates a client from the arguments name, login, third argument and tariff (index 4). The
    ''' name and login must each be at least 3 characters long. It returns False if a client with
    ''' that name already exists under either lookup. Otherwise it returns True, even when
    ''' CleanUserAndAdd later reports failure.
    ''' </summary>
    Function API_AddClient(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 4 And Params(0).Length >= 3 And Params(1).Length >= 3 Then
                Dim tempuser As New User(False)

                GetVal(Params(0))
                GetVal(Params(1))
                GetVal(Params(2))

                If Not IsNothing(FindUSRindex(Params(0), False, -1, False, -1)) Then Return False
                If Not IsNothing(FindUSRindex2(Params(0), Nothing, False, -1, False)) Then Return False

                ' Keeps the ShortGUID the new User already has, unless another client uses it. On
                ' a clash, a new 15-digit random string is drawn and checked again, looping until
                ' it is unique.
                GoTo PASS2
PASS1:
                tempuser.Autorize.ShortGUID = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
PASS2:
                If Not IsNothing(FindUSRindexFromShortGUID(tempuser.Autorize.ShortGUID, 0, Nothing, -1)) Then GoTo PASS1

                tempuser.Autorize.Client = Params(0)
                tempuser.Autorize.Login = Params(1)
                tempuser.Autorize.Pass = Params(2)

                tempuser.Autorize.IP_MAC.Clear()
                Dim DialInNameNotDefined As Boolean = False
                ' The third argument is also split on semicolons as a list of addresses. Only
                ' pieces longer than 6 characters are considered, and a piece is added only when
                ' no existing client owns it. A numeric lookup is used when the piece converts to
                ' a non-zero integer; otherwise a string lookup is used.
                If Params(2).Length > 6 Then
                    Dim s() As String = Params(2).Trim(""""c).Split(";"c)
                    For i = 0 To s.Length - 1
                        If s(i).Length > 6 Then
                            Dim StaticIP As Integer = ConvertIPtoINT(s(i))
                            Dim BuferUserInfo As User = If(StaticIP <> 0, FindUserFromIP2(StaticIP, 0, Nothing, False, -1, Nothing, False, -1, False), FindUserFromIP_old(s(i), 0, Nothing, Nothing, -1, True))
                            If IsNothing(BuferUserInfo) Then
                                tempuser.Autorize.IP_MAC.Add(New IP_MAC_Info(s(i), "", ConvertIPtoINT(s(i)), "", 0, tempuser))
                            End If
                        End If
                    Next

                    ' If nothing usable was added, control falls into the same flag as a short
                    ' argument, so an address is allocated from the tariff's pool further down.
                    If tempuser.Autorize.IP_MAC.Count = 0 Then GoTo DEF
                Else
DEF:
                    DialInNameNotDefined = True
                End If

                AddInitServicesForClient(tempuser)

                ' The initiator is set before SetTarif, which receives it through the user's
                ' billing state.
                tempuser.Billing.ChangeTariffInitiator = 1
                tempuser.Billing.SetTarif(Params(4), False, False, False, False, False, False, False, True, True, False, False)
                ' New Date is Date.MinValue, so the first address starts with no recorded
                ' activity.
                tempuser.Autorize.IP_MAC(0).LastActiveTime = New Date
                tempuser.Billing.LastActiveTime2 = Now
                tempuser.Billing.LastProcessSubscriptionFee = Now

                ' When no address came from the arguments, the client gets the tariff's default
                ' balance, rounded to 2 decimals away from zero (for example 0.125 becomes 0.13).
                ' It also gets the first free address from the tariff's linked pool, or pool GUID
                ' 0 when the tariff is not found.
                If DialInNameNotDefined Then
                    Dim TempTariffIndex As TarifInfo = FindTarifIndex(Params(4), False, Nothing)
                    Dim LinkedPoolGUID As Long = If(Not IsNothing(TempTariffIndex), TempTariffIndex.LinkedPoolGUID, 0)
                    Dim linkedTikIndex As Integer = If(Not IsNothing(TempTariffIndex), FindTikIndex(TempTariffIndex.LinkedToTik, -1, True), -1)
                    If Not IsNothing(TempTariffIndex) Then tempuser.Billing.LastChangeMoneyComment = Strings(175) : tempuser.Billing.Money = Math.Round(TempTariffIndex.DefaultBallance, 2, MidpointRounding.AwayFromZero)

                    Dim FreeIP As String = GetFirstFreeIP(True, LinkedPoolGUID, 0, GetLinkedTiks(tempuser), tempuser, Nothing, Nothing, False, -1)
                    tempuser.Autorize.IP_MAC.Add(New IP_MAC_Info(FreeIP, "", ConvertIPtoINT(FreeIP), "", 0, tempuser))
                End If

                ProcessInitialBallance(tempuser, tempuser.Billing.Tarif)

                ' Date.MaxValue as the removal date keeps the client from counting as removed.
                tempuser.Billing.RemovedDate = Date.MaxValue

                WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Script, SE.GUID, tempuser.Autorize.ShortGUID, 0, tempuser.Autorize.Client, "", "")

                ' Initialisation and the refresh of tariff and group work parameters run only if
                ' CleanUserAndAdd accepted the user.
                Dim cl As Boolean = CleanUserAndAdd(tempuser, False)
                If cl Then
                    InitUser(tempuser, True, False, Nothing)
                    RefreshWorkparams(tempuser.Billing.Tarif, tempuser.Billing.Group)
                End If

                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Updates a client's name, login and third field, its address list (argument 4, separated by
    ''' semicolons), its two dates and, optionally, its dial-in name. At least seven arguments are
    ''' required, and the new name and login must each be at least 3 characters long.
    ''' </summary>
    Function API_EditClient(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 6 And Params(1).Length >= 3 And Params(2).Length >= 3 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then
                    ' The pre-edit network-identity trigger has to run before any identity field
                    ' changes, so it sees the old values.
                    preClientEditedNetIdent_Trigger(tempuser)

                    tempuser.Autorize.Client = Params(1)
                    tempuser.Autorize.Login = Params(2)
                    tempuser.Autorize.Pass = Params(3)

                    Dim ips() As String = Params(4).Split(";"c)
                    ' For each piece longer than 6 characters that no client currently owns, the
                    ' whole split list is written into the client's entries by position. Existing
                    ' slots are overwritten, and missing ones are appended. Slots beyond the
                    ' list's length are left untouched.
                    For i = 0 To ips.Length - 1
                        If ips(i).Length > 6 Then
                            Dim StaticIP As Integer = ConvertIPtoINT(ips(i))
                            Dim BuferUserInfo As User = If(StaticIP <> 0, FindUserFromIP2(StaticIP, 0, Nothing, False, -1, Nothing, False, -1, False), FindUserFromIP_old(ips(i), 0, Nothing, Nothing, -1, True))
                            If IsNothing(BuferUserInfo) Then
                                For cx1 = 0 To ips.Length - 1
                                    If tempuser.Autorize.IP_MAC.Count > cx1 Then
                                        tempuser.Autorize.IP_MAC(cx1).IP = ips(cx1)
                                    Else
                                        tempuser.Autorize.IP_MAC.Add(New IP_MAC_Info(ips(cx1), "",
                                                                                     StaticIP, "", 0, tempuser))
                                    End If
                                Next
                            End If
                        End If
                    Next


                    ' Each date is replaced only when its trimmed text parses as a date; otherwise
                    ' the stored date is kept.
                    If IsDate(Params(5).Trim(" "c).Trim(""""c)) Then tempuser.Autorize.Date1 = Params(5).Trim(" "c).Trim(""""c)
                    If IsDate(Params(6).Trim(" "c).Trim(""""c)) Then tempuser.Autorize.Date2 = Params(6).Trim(" "c).Trim(""""c)

                    If Params.Length > 7 Then tempuser.Autorize.DialInName = Params(7)

                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tempuser.Autorize.ShortGUID, 0, tempuser.Autorize.Client, "", "")

                    RefreshWorkparams(tempuser.Billing.Tarif, tempuser.Billing.Group)

                    MyParams.TriggerActions.Add(New TriggerActionInfo(tempuser, TriggerAction.Edited, {False, False, False, False}))

                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the formatted turbo start time of the named client, or ReturnDate("") when the
    ''' client is not found.
    ''' </summary>
    Function API_GetTurboStartTime(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then Return ReturnDate(tempuser.Billing.TurboStartIn)
            End If
        End If

        Return ReturnDate("")
    End Function

    ''' <summary>
    ''' The stop time is the start time plus the tariff's Turbo.TurboLen in minutes, so a 10:00
    ''' start with a length of 90 gives 11:30. A client whose tariff has an empty name falls through
    ''' to ReturnDate("").
    ''' </summary>
    Function API_GetTurboStopTime(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then
                    If tempuser.Billing.Tarif.Name.Length > 0 Then Return ReturnDate(tempuser.Billing.TurboStartIn.AddMinutes(tempuser.Billing.Tarif.Turbo.TurboLen))
                End If
            End If
        End If

        Return ReturnDate("")
    End Function

    ''' <summary>
    ''' Every argument is treated as a client name, and turbo is started for each one found. The
    ''' function returns True if at least one client was found.
    ''' </summary>
    Function API_StartTurbo(Params() As String, SE As ScriptEngine) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For i = 0 To Params.Length - 1
                    Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                    If Not IsNothing(tempuser) Then
                        StartTurbo(tempuser, 1, 0, SE.GUID, InitiatorType.Script, False)
                        OK = True
                    End If
                Next
            End If
        End If

        Return OK
    End Function

    ''' <summary>
    ''' Stops turbo for each named client that is found. The result is True if any client was found,
    ''' whether or not turbo was active.
    ''' </summary>
    Function API_AbortTurbo(Params() As String, SE As ScriptEngine) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For i = 0 To Params.Length - 1
                    Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                    If Not IsNothing(tempuser) Then
                        StopTurbo(tempuser, SE.GUID, InitiatorType.Script, False)
                        OK = True
                    End If
                Next
            End If
        End If

        Return OK
    End Function

    Function API_GetPromisePayStartTime(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then Return ReturnDate(tempuser.Billing.DelayedPayStartIn)
            End If
        End If

        Return ReturnDate("")
    End Function

    ''' <summary>
    ''' The stop time is the promised-pay start plus the tariff's DelayedFeeAddDays, so a start on
    ''' the 1st with 3 days gives the 4th. A tariff with an empty name gives ReturnDate("").
    ''' </summary>
    Function API_GetPromisePayStopTime(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then
                    If tempuser.Billing.Tarif.Name.Length > 0 Then Return ReturnDate(tempuser.Billing.DelayedPayStartIn.AddDays(tempuser.Billing.Tarif.DelayedFee.DelayedFeeAddDays))
                End If
            End If
        End If

        Return ReturnDate("")
    End Function

    ''' <summary>
    ''' Starts promised pay for the first named client only. An optional second argument names a
    ''' specific promised-pay definition, whose GUID is passed on together with a flag saying it was
    ''' found. If the name is unknown, the flag stays False and PayID stays 0.
    ''' </summary>
    Function API_StartPromisePay(Params() As String, SE As ScriptEngine) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then
                    If tempuser.Billing.Tarif.Name.Length > 0 Then
                        Dim OneGUID_Finded As Boolean = False
                        Dim PayID As Long = 0

                        If Params.Length > 1 Then
                            If Not IsNothing(Params(1)) Then
                                Dim tempInfo As DelayedFeeInfo = FindIndexCore.FindDelayedPayFromName(Params(1).Trim(" "c).Trim(""""c))
                                If Not IsNothing(tempInfo) Then OneGUID_Finded = True : PayID = tempInfo.GUID
                            End If
                        End If

                        ' An already active promised pay is left alone, but the function still
                        ' returns True whenever the client exists and has a named tariff.
                        If Not IsPromisedPay(tempuser, 0, False, False) Then
                            StartPromisePay(tempuser, "*", OneGUID_Finded, PayID, False, False, SE.GUID, InitiatorType.Script, 0, False)
                        End If

                        OK = True
                    End If
                End If
            End If
        End If

        Return OK
    End Function

    ''' <summary>
    ''' For each named client, promised pay is stopped only when its start time lies less than 3333
    ''' days in the past. A start time in the future also passes this test. The result is True for
    ''' any found client, stopped or not.
    ''' </summary>
    Function API_AbortPromisePay(Params() As String, SE As ScriptEngine) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For i = 0 To Params.Length - 1
                    Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                    If Not IsNothing(tempuser) Then
                        If (Now - tempuser.Billing.DelayedPayStartIn).TotalDays < 3333 Then StopPromisePay(tempuser, False, True, SE.GUID, InitiatorType.Script, False)
                        OK = True
                    End If
                Next
            End If
        End If

        Return OK
    End Function

    ''' <summary>
    ''' Returns True only when the named client exists and IsPromisedPay reports an active promised
    ''' pay.
    ''' </summary>
    Function API_IsPromisePay(Params() As String) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then OK = IsPromisedPay(tempuser, 0, False, False)
            End If
        End If

        Return OK
    End Function

    Function API_IsTurbo(Params() As String) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                If Not IsNothing(tempuser) Then OK = IsTurbo(tempuser, 0)
            End If
        End If

        Return OK
    End Function

    ''' <summary>
    ''' Inside a removal trigger, the client is looked up among removed users, because the normal
    ''' lookup would no longer find it.
    ''' </summary>
    Function API_IsDialIn(Params() As String, SE As ScriptEngine) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                    If Not IsNothing(tempuser) Then OK = tempuser.Autorize.DialIn
                Else
                    Dim tempuser As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)

                    If Not IsNothing(tempuser) Then OK = tempuser.Autorize.DialIn
                End If
            End If
        End If

        Return OK
    End Function

    ''' <summary>
    ''' Same lookup rule as API_IsDialIn. It returns the dial-in name, or an empty string when the
    ''' client is not found.
    ''' </summary>
    Function API_GetDialInName(Params() As String, SE As ScriptEngine) As String
        Dim OK As String = ""

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)

                    If Not IsNothing(tempuser) Then OK = tempuser.Autorize.DialInName
                Else
                    Dim tempuser As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)

                    If Not IsNothing(tempuser) Then OK = tempuser.Autorize.DialInName
                End If
            End If
        End If

        Return OK
    End Function

    ''' <summary>
    ''' A trimmed name of 3 or more characters is stored, logged and followed by both an Edited and
    ''' a NetIdent trigger. A shorter name only switches DialIn off, with no log entry or trigger.
    ''' Either way a found client gives "True".
    ''' </summary>
    Function API_SetClientDialInName(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(tempuser) Then
                    Dim buferV As String = Params(1).Trim(" "c).Trim(""""c)
                    If buferV.Length > 2 Then
                        preClientEditedNetIdent_Trigger(tempuser)

                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tempuser.Autorize.ShortGUID, 0, tempuser.Autorize.Client, "", "")

                        tempuser.Autorize.DialInName = buferV
                        MyParams.TriggerActions.Add(New TriggerActionInfo(tempuser, TriggerAction.Edited, {False, False, False, False}))
                        MyParams.TriggerActions.Add(New TriggerActionInfo(tempuser, TriggerAction.NetIdent))
                    Else
                        tempuser.Autorize.DialIn = False
                    End If

                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns whether the named client is linked to the router named in the second argument, with
    ''' spaces and quotes trimmed from that name. It returns False when the client is not found.
    ''' </summary>
    Function API_IsLinkedToMikroTik(Params() As String) As Boolean
        Dim OK As Boolean = False

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim tempuser As User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(tempuser) Then OK = tempuser.Billing.LinkedToTik(Params(1).Trim(" "c).Trim(""""c), False)
            End If
        End If

        Return OK
    End Function

End Module
End Namespace
