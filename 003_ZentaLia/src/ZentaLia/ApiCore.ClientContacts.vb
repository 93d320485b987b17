' Script-callable functions that read and change per-client data: personal fee and credit
' settings, per-service personal fees, contact fields, the password, the MAC and the IP list, plus
' helpers that split and join script variables and start an external process. Each takes the raw
' argument array from a script call, strips spaces and surrounding double quotes from the
' arguments, and then resolves the client with FindUSRindex, FindUSRindex2 or one of the
' FindUserFromIP lookups before acting. Most setters write an action log entry tagged with the
' calling ScriptEngine's GUID, and the contact, password and MAC setters also queue an Edited
' trigger action on MyParams.TriggerActions. The contact getters search removed clients instead
' when the script runs from a remove-user trigger, and they wrap each result in double quotes so
' the script receives a string literal.
Namespace ZentaLia
Partial Module ApiCore
    ''' <summary>
    ''' Params are the client identifier, the fee algorithm as an integer, the fee amount and an
    ''' optional number of days. The amount is converted with CSng after BadDecimalSeparator is
    ''' replaced by GoodDecimalSeparator. PersonalFeePlaneDisable is cleared first and is set again
    ''' only when a positive day count is given. Returns True when the client was found and False
    ''' otherwise, and the logged value is the algorithm number.
    ''' </summary>
    Friend Function API_SetPersonalFee(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then

                Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(tmpUSR) = False Then
                    tmpUSR.Billing.PersonalFeeAlgoritm = CInt(Params(1).Trim(" ").Trim(""""))
                    tmpUSR.Billing.PersonalFee = CSng(Params(2).Trim(" ").Trim("""").Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    tmpUSR.Billing.PersonalFeePlaneDisable = False
                    If Params.Length > 3 Then
                        ' The trimmed text is written back into Params(3) before it is tested.
                        ' With "2.5" the disable time becomes now plus two and a half days. A
                        ' non-numeric, zero or negative value leaves the flag False and does not
                        ' touch the stored disable time.
                        Params(3) = Params(3).Trim(" ").Trim("""").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNothing(Params(3)) = False Then
                            If IsNumeric(Params(3)) Then
                                If CSng(Params(3)) > 0 Then
                                    tmpUSR.Billing.PersonalFeeDisableTime = Now.AddDays(CSng(Params(3)))
                                    tmpUSR.Billing.PersonalFeePlaneDisable = True
                                End If
                            End If
                        End If
                    End If

                    WriteActionLog(InitiatorAction.ClientSetPersonalFee, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, tmpUSR.Billing.PersonalFeeAlgoritm, tmpUSR.Autorize.Client, "", "")
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the personal fee from the client's live handler for the service named in Params(1).
    ''' The handler is found by passing the service's GUID from FindServiceIndex to
    ''' FindServiceHandlerFromGUID. A missing client, service or handler yields 0, which looks the
    ''' same as a real zero fee. Params is not null-checked here, so callers pass at least two
    ''' arguments.
    ''' </summary>
    Friend Function API_GetServicePersonalFee(ByVal Params() As String) As Single
        Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
        If IsNothing(tmpUSR) = False Then
            Dim tmp_svc As Settings.CustomServiceInfo = FindServiceIndex(Params(1).Trim(" ").Trim(""""))
            If IsNothing(tmp_svc) = False Then
                Dim sub_tmp As CurServiceInfo = FindServiceHandlerFromGUID(tmpUSR, tmp_svc.GUID)
                If IsNothing(sub_tmp) = False Then
                    Return sub_tmp.PersonalFee
                End If
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Uses the same lookup chain as API_GetServicePersonalFee but returns the algorithm number,
    ''' with 0 when any lookup fails.
    ''' </summary>
    Friend Function API_GetServicePersonalFeeAlgoritm(ByVal Params() As String) As Integer
        Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
        If IsNothing(tmpUSR) = False Then
            Dim tmp_svc As Settings.CustomServiceInfo = FindServiceIndex(Params(1).Trim(" ").Trim(""""))
            If IsNothing(tmp_svc) = False Then
                Dim sub_tmp As CurServiceInfo = FindServiceHandlerFromGUID(tmpUSR, tmp_svc.GUID)
                If IsNothing(sub_tmp) = False Then
                    Return sub_tmp.PersonalFeeAlgoritm
                End If
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Params are the client, the service name, the algorithm, the fee and an optional day count.
    ''' The setting lives in two places: the stored list Billing.ServicesWithPersonalFee, matched by
    ''' service GUID, and the client's live CurServiceInfo handler. This function updates both.
    ''' </summary>
    Friend Function API_SetServicePersonalFee(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 3 Then
                Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(tmpUSR) = False Then

                    Dim PersonalFeeAlgoritm As Integer = CInt(Params(2).Trim(" ").Trim(""""))
                    Dim PersonalFee As Single = CSng(Params(3).Trim(" ").Trim("""").Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    Dim PersonalFeePlaneDisable As Boolean = False
                    ' Date.MaxValue and a False flag are what get stored when no positive day
                    ' count is supplied.
                    Dim PersonalFeeDisableTime As Date = Date.MaxValue

                    If Params.Length > 4 Then
                        Params(4) = Params(4).Trim(" ").Trim("""").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNothing(Params(4)) = False Then
                            If IsNumeric(Params(4)) Then
                                If CSng(Params(4)) > 0 Then
                                    PersonalFeeDisableTime = Now.AddDays(CSng(Params(4)))
                                    PersonalFeePlaneDisable = True
                                End If
                            End If
                        End If
                    End If

                    ' An unknown service name changes nothing, but execution still reaches the log
                    ' entry and returns True.
                    Dim tmp_svc As Settings.CustomServiceInfo = FindServiceIndex(Params(1).Trim(" ").Trim(""""))
                    If IsNothing(tmp_svc) = False Then
                        ' The scan runs backwards so that Remove cannot shift an index that is
                        ' still to be visited. Exit For stops at the first entry with a matching
                        ' GUID, so each call touches at most one entry.
                        For i = tmpUSR.Billing.ServicesWithPersonalFee.Count - 1 To 0 Step -1
                            Dim pfee As User.BillingInfo.ServicesPersonalFee = tmpUSR.Billing.ServicesWithPersonalFee(i)
                            If pfee.DstGUID = tmp_svc.GUID Then
                                ' The entry is removed when the new algorithm is AsInService, and
                                ' updated otherwise.
                                If PersonalFeeAlgoritm = CurServiceInfo.PersonalFeeAlgoritmType.AsInService Then
                                    tmpUSR.Billing.ServicesWithPersonalFee.Remove(pfee)
                                Else
                                    pfee.PersonalFee = PersonalFee
                                    pfee.PersonalFeeAlgoritm = PersonalFeeAlgoritm
                                    pfee.PersonalFeeDisableTime = PersonalFeeDisableTime
                                    pfee.PersonalFeePlaneDisable = PersonalFeePlaneDisable
                                End If
                                Exit For
                            End If
                        Next
                        ' A new entry is added only for a non-AsInService algorithm when no entry
                        ' with this GUID is left after the loop. If the loop has just updated an
                        ' entry, Exists is True, and this call never adds a second entry for the
                        ' same service.
                        If PersonalFeeAlgoritm <> CurServiceInfo.PersonalFeeAlgoritmType.AsInService AndAlso Not tmpUSR.Billing.ServicesWithPersonalFee.Exists(Function(x) x.DstGUID = tmp_svc.GUID) Then tmpUSR.Billing.ServicesWithPersonalFee.Add(New User.BillingInfo.ServicesPersonalFee(tmp_svc.GUID, PersonalFee, PersonalFeeAlgoritm, PersonalFeePlaneDisable, PersonalFeeDisableTime))
                        ' The live handler, if the client has one for this service, receives the
                        ' same values. Its disable time is overwritten only when the flag is True.
                        ' Without a day count, the handler therefore keeps its previous time while
                        ' the list entry gets Date.MaxValue.
                        Dim sub_tmp As CurServiceInfo = FindServiceHandlerFromGUID(tmpUSR, tmp_svc.GUID)
                        If IsNothing(sub_tmp) = False Then
                            sub_tmp.PersonalFeeAlgoritm = PersonalFeeAlgoritm
                            sub_tmp.PersonalFee = PersonalFee
                            sub_tmp.PersonalFeePlaneDisable = PersonalFeePlaneDisable
                            If sub_tmp.PersonalFeePlaneDisable = True Then sub_tmp.PersonalFeeDisableTime = PersonalFeeDisableTime
                        End If
                    End If

                    ' The log records the client-wide Billing.PersonalFeeAlgoritm, not the
                    ' per-service algorithm set above.
                    WriteActionLog(InitiatorAction.ClientSetPersonalFee, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, tmpUSR.Billing.PersonalFeeAlgoritm, tmpUSR.Autorize.Client, "", "")
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Works like API_SetPersonalFee but for the client's personal credit. The algorithm comes from
    ''' Params(1), the amount from Params(2), and an optional positive day count in Params(3) sets
    ''' PersonalCreditDisableTime to now plus that many days. Unlike the fee setter, it then passes
    ''' the client to UpdateUserInREMOTE after logging.
    ''' </summary>
    Friend Function API_SetPersonalCredit(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(tmpUSR) = False Then
                    tmpUSR.Billing.PersonalCreditAlgoritm = CInt(Params(1).Trim(" ").Trim(""""))
                    tmpUSR.Billing.PersonalCredit = CSng(Params(2).Trim(" ").Trim("""").Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    tmpUSR.Billing.PersonalCreditPlaneDisable = False
                    If Params.Length > 3 Then
                        Params(3) = Params(3).Trim(" ").Trim("""").Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNothing(Params(3)) = False Then
                            If IsNumeric(Params(3)) Then
                                If CSng(Params(3)) > 0 Then
                                    tmpUSR.Billing.PersonalCreditDisableTime = Now.AddDays(CSng(Params(3)))
                                    tmpUSR.Billing.PersonalCreditPlaneDisable = True
                                End If
                            End If
                        End If
                    End If
                    WriteActionLog(InitiatorAction.ClientSetPersonalCredit, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, tmpUSR.Billing.PersonalCreditAlgoritm, tmpUSR.Autorize.Client, "", "")
                    UpdateUserInREMOTE(tmpUSR, Nothing, -1)

                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Params are the source text, the delimiter and the name of the target script variable. The
    ''' target must already exist and hold an array; otherwise nothing is written and False is
    ''' returned. Quotes are stripped from the source and the delimiter, but inner spaces are kept.
    ''' For example, source "a, b" with delimiter "," stores {"a", " b"}, because Split treats the
    ''' delimiter as a whole string.
    ''' </summary>
    Friend Function API_Split(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 2 Then
                ' Only spaces are trimmed from the variable name, so the name must be passed
                ' unquoted.
                Dim curVariable As VariablesInfo = GetVariable(Params(2).Trim(" "), SE)
                If IsNothing(curVariable) = False Then
                    If IsNothing(curVariable.Value) = False Then
                        If TypeOf (curVariable.Value) Is Array Then
                            curVariable.Value = Split(Params(0).Trim(""""), Params(1).Trim(""""))
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Params are the name of an array variable and a separator. Each element's ToString has
    ''' surrounding quotes stripped before joining, so elements "x" and "y" with separator "-" give
    ''' x-y. A missing or non-array variable falls through to the final Return.
    ''' </summary>
    Friend Function API_Join(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim curVariable As VariablesInfo = GetVariable(Params(0).Trim(" "), SE)
                If IsNothing(curVariable) = False Then
                    If IsNothing(curVariable.Value) = False Then
                        If TypeOf (curVariable.Value) Is Array Then
                            Dim str As New List(Of String)
                            For Each el In curVariable.Value
                                str.Add(el.ToString.Trim(""""))
                            Next

                            Return Join(str.ToArray, Params(1).Trim(""""))
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Params are the program path, its arguments, a wait flag and a hidden-window flag, and only
    ''' the path is required. Single quotes in the arguments become double quotes, so a script can
    ''' write -o 'C:\x y' inside its own double-quoted literal and the process receives -o "C:\x y".
    ''' </summary>
    Friend Function API_Exec(ByVal Params() As String) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim arg1 As Char = Chr(34)
                Params(0) = Params(0).Trim(arg1)
                If Params.Length < 2 Then
                    ' ReDim Preserve to upper bound 1 gives a two-element array and keeps the path
                    ' in Params(0), so the later Params(1) access is valid.
                    ReDim Preserve Params(1)
                    Params(1) = ""
                End If
                Params(1) = Params(1).Trim(arg1).Replace("'", """")

                Dim p As New Process
                Dim s As New ProcessStartInfo

                s.FileName = Params(0)
                s.Arguments = Params(1)
                ' When the fourth parameter parses as True, no console window is created.
                ' UseShellExecute must be False for CreateNoWindow to take effect. Text that
                ' Boolean.TryParse rejects leaves res False.
                If Params.Length > 3 Then
                    Params(3) = Params(3).Trim(arg1)
                    Dim res As Boolean = False
                    Boolean.TryParse(Params(3), res)
                    If res = True Then
                        s.CreateNoWindow = True
                        s.UseShellExecute = False
                    End If
                End If

                p.StartInfo = s
                p.Start()
                ' The wait flag is read only after Start. When it is True, the call polls
                ' HasExited every millisecond and blocks the script until the process ends.
                ' Otherwise Dispose runs at once, which releases the Process object but does not
                ' stop the program.
                If Params.Length > 2 Then
                    Params(2) = Params(2).Trim(arg1)
                    Dim res As Boolean = False
                    Boolean.TryParse(Params(2), res)
                    If res = True Then
                        Do While p.HasExited = False
                            Threading.Thread.Sleep(1)
                        Loop
                    End If
                End If
                p.Dispose()
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Params are the client identifier and a date string. IsDate is checked before the client
    ''' lookup, so an unparseable date changes nothing. The client is resolved with FindUSRindex.
    ''' SetLastFeeDate then receives the date with Script as the initiator type and the script's
    ''' GUID.
    ''' </summary>
    Friend Function API_SetLastSubscriptionFeeTime(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                If IsDate(Params(1).Trim(" ").Trim("""")) Then
                    Dim date0 As Date = CDate(Params(1).Trim(" ").Trim(""""))
                    Dim tmpUSR As User = FindUSRindex(Params(0).Trim(" ").Trim(""""), False, -1, False)
                    If IsNothing(tmpUSR) = False Then
                        Dim sb = New Text.StringBuilder("")

                        AddArgsToString(sb, DateToBinary(date0))
                        If TEST_SVC = True Then AddArgsToString(sb, tmpUSR.Autorize.ShortGUID)
                        SetLastFeeDate(tmpUSR, date0, True, InitiatorType.Script, SE.GUID, False, Nothing)
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' The new ICQ value is compared with the stored one before it is assigned. The log entry and
    ''' Edited trigger are produced only when the value actually changes, but True is returned
    ''' whenever the client exists.
    ''' </summary>
    Friend Function API_SetClientICQ(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim tmpUSR As User = FindUSRindex(Params(0).Trim(" ").Trim(""""), False, -1, False)
                If IsNothing(tmpUSR) = False Then
                    Dim need_send_Email As Boolean = tmpUSR.PersonalInfo.ICQ <> Params(1).Trim(" ").Trim("""")
                    tmpUSR.PersonalInfo.ICQ = Params(1).Trim(" ").Trim("""")
                    If need_send_Email = True Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, 0, tmpUSR.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(tmpUSR, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the mail address wrapped in double quotes, or an empty quoted pair when no client
    ''' matches. SE.FromRemoveUserTrigger switches the lookup from FindUSRindex to
    ''' FindRemovedUSRindex2.
    ''' </summary>
    Friend Function API_GetClientMail(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex(Params(0).Trim(" ").Trim(""""), False, -1, False)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.Mail & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.Mail & """"
                    End If
                End If
            End If
        End If

        Return """"""
    End Function

    ''' <summary>
    ''' Follows the same pattern as API_GetClientMail for the ICQ field.
    ''' </summary>
    Friend Function API_GetClientICQ(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex(Params(0).Trim(" ").Trim(""""), False, -1, False)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.ICQ & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.ICQ & """"
                    End If
                End If
            End If
        End If

        Return """"""
    End Function

    ''' <summary>
    ''' Params(0) is tested with ConvertIPtoINT. A non-zero result selects FindUserFromIP2 with the
    ''' numeric address; otherwise FindUserFromIP_old receives the raw text. The log entry is
    ''' written before the mail field changes, and True is returned whenever a client was found,
    ''' even if the value is unchanged.
    ''' </summary>
    Friend Function API_SetClientMail(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim tmpUSR As User
                Dim val1 As String = ""
                val1 = Params(0).Trim(" ").Trim("""")
                Dim ip = ConvertIPtoINT(val1)
                If ip <> 0 Then
                    tmpUSR = FindUserFromIP2(ip, 0, Nothing, False, -1, Nothing, False)
                Else
                    tmpUSR = FindUserFromIP_old(val1, 0, Nothing, Nothing)
                End If

                If IsNothing(tmpUSR) = False Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, 0, tmpUSR.Autorize.Client, "", "")
                    tmpUSR.PersonalInfo.Mail = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(tmpUSR, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Follows the same pattern as API_GetClientMail for the passport field.
    ''' </summary>
    Friend Function API_GetClientPassport(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex(Params(0).Trim(" ").Trim(""""), False, -1, False)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.Passport & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.Passport & """"
                    End If
                End If
            End If
        End If

        Return """"""
    End Function

    ''' <summary>
    ''' The client is resolved the same way as in API_SetClientMail. The Edited trigger's third flag
    ''' is False here, whereas the mail and phone setters pass True.
    ''' </summary>
    Friend Function API_SetClientPassport(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim tmpUSR As User
                Dim val1 As String = ""
                val1 = Params(0).Trim(" ").Trim("""") 'username or ip

                Dim ip = ConvertIPtoINT(val1)
                If ip <> 0 Then
                    tmpUSR = FindUserFromIP2(ip, 0, Nothing, False, -1, Nothing, False)
                Else
                    tmpUSR = FindUserFromIP_old(val1, 0, Nothing, Nothing)
                End If
                If IsNothing(tmpUSR) = False Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, 0, tmpUSR.Autorize.Client, "", "")
                    tmpUSR.PersonalInfo.Passport = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(tmpUSR, Settings.TriggerAction.Edited, New Object() {False, True, False, True}))
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sets MobileTel on a client found with FindUSRindex2. The log entry comes before the change
    ''' and the Edited trigger after it.
    ''' </summary>
    Friend Function API_SetClientPhone(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(tmpUSR) = False Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, 0, tmpUSR.Autorize.Client, "", "")
                    tmpUSR.PersonalInfo.MobileTel = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(tmpUSR, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns MobileTel in quotes, using FindUSRindex2 for live clients and FindRemovedUSRindex2
    ''' inside a remove-user trigger.
    ''' </summary>
    Friend Function API_GetClientPhone(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.MobileTel & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.MobileTel & """"
                    End If
                End If
            End If
        End If

        Return """"""
    End Function
    ''' <summary>
    ''' Works like API_SetClientPhone but writes HomeTel.
    ''' </summary>
    Friend Function API_SetClientPhone2(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(tmpUSR) = False Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, 0, tmpUSR.Autorize.Client, "", "")
                    tmpUSR.PersonalInfo.HomeTel = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(tmpUSR, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Works like API_GetClientPhone but returns HomeTel.
    ''' </summary>
    Friend Function API_GetClientPhone2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.HomeTel & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.PersonalInfo.HomeTel & """"
                    End If
                End If
            End If
        End If

        Return """"""
    End Function

    ''' <summary>
    ''' Returns the stored password in quotes. The lookup switches to removed clients when the
    ''' script runs from a remove-user trigger.
    ''' </summary>
    Friend Function API_GetClientPassword(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.Autorize.Pass & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.Autorize.Pass & """"
                    End If
                End If

            End If
        End If

        Return """"""
    End Function

    ''' <summary>
    ''' preClientEditedNetIdent_Trigger is called before the password is replaced, so it sees the
    ''' client's old value. The Edited trigger is queued afterwards with its last flag False, as in
    ''' the MAC setter.
    ''' </summary>
    Friend Function API_SetClientPassword(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(tmpUSR) = False Then
                    preClientEditedNetIdent_Trigger(tmpUSR)
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, 0, tmpUSR.Autorize.Client, "", "")
                    tmpUSR.Autorize.Pass = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(tmpUSR, Settings.TriggerAction.Edited, New Object() {False, True, True, False}))
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Refuses a MAC that a lookup already finds. preClientEditedNetIdent_Trigger runs before that
    ''' check, so it is called even when False is returned. A value longer than 11 characters is
    ''' parsed as hex after colons are removed: "00:1A:2B:3C:4D:5E" becomes 0x001A2B3C4D5E and is
    ''' passed to FindUSRindexFromMAC2. Shorter text goes to FindUSRindexFromMAC_old unchanged.
    ''' </summary>
    Friend Function API_SetClientMAC(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim val2 As String = ""
                val2 = Params(1).Trim(" ").Trim("""")
                Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(tmpUSR) = False Then
                    preClientEditedNetIdent_Trigger(tmpUSR)
                    Dim mac = 0L
                    If val2.Length > 11 Then
                        Try
                            ' A parse failure is swallowed and leaves mac at 0, which sends the
                            ' check to the text-based lookup.
                            mac = Long.Parse(val2.Replace(":", ""), Globalization.NumberStyles.HexNumber)
                        Catch ex As Exception
                        End Try
                    End If
                    Dim ind = -1
                    If mac <> 0 Then
                        ind = FindUSRindexFromMAC2(mac, Nothing)
                    Else
                        ind = FindUSRindexFromMAC_old(val2, Nothing)
                    End If
                    ' Any index above -1 means the MAC was found, and the function returns before
                    ' logging or changing anything.
                    If ind > -1 Then Return False

                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, tmpUSR.Autorize.ShortGUID, 0, tmpUSR.Autorize.Client, "", "")
                    ' SetMac receives the trimmed text rather than the parsed number. When the
                    ' tariff has MakeStaticMACOnly set, DropDynamicARP is flagged afterwards.
                    tmpUSR.Autorize.SetMac(Params(1).Trim(" ").Trim(""""), 0)
                    If tmpUSR.Billing.Tarif.MakeStaticMACOnly = True Then tmpUSR.Billing.DropDynamicARP = True
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(tmpUSR, Settings.TriggerAction.Edited, New Object() {False, True, True, False}))
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns only the MAC of the first IP_MAC entry, wrapped in quotes.
    ''' </summary>
    Friend Function API_GetClientMAC(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then

                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.Autorize.IP_MAC(0).MAC & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Return """" & tmpUSR.Autorize.IP_MAC(0).MAC & """"
                    End If
                End If

            End If
        End If

        Return """"""
    End Function

    Friend Function API_GetClientIP(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim tmpUSR As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(tmpUSR) = False Then
                        Dim sb As New Text.StringBuilder
                        For i = tmpUSR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            If tmpUSR.Autorize.IP_MAC(i).IP.Length > 5 Then sb.Append(tmpUSR.Autorize.IP_MAC(i).IP & ";")
                        Next

                        Return """" & sb.ToString.TrimEnd(";") & """"
                    End If
                Else
                    Dim tmpUSR As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(tmpUSR) = False Then
                        Dim sb As New Text.StringBuilder
                        For i = tmpUSR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            ' In the removed-client branch, each stored IP has any trailing
                            ' semicolon trimmed before one is appended, so separators are not
                            ' doubled.
                            If tmpUSR.Autorize.IP_MAC(i).IP.Length > 5 Then sb.Append(tmpUSR.Autorize.IP_MAC(i).IP.TrimEnd(";") & ";")
                        Next
                        Return """" & sb.ToString.TrimEnd(";") & """"
                    End If
                End If
            End If
        End If

        Return """"""
    End Function
End Module
End Namespace
