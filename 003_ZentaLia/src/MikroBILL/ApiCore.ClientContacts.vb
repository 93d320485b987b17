' Provides script-callable functions that read and change a client's per-service personal fees,
' personal credit, contact fields, password, MAC and IP list, plus helpers that split and join
' script array variables and start an external process. Each function gets a Params string array
' from the script engine and trims spaces and double quotes from each value it reads. It then
' finds the client by identifier through FindUSRindex2 or FindUSRindex, or by IP address in the
' mail and passport setters, and reads or changes the User object. Getters wrap the result in
' double quotes, and while the engine runs a remove-user trigger they search removed clients
' instead. Most setters write an action log entry and queue a TriggerActionInfo on
' MyParams.TriggerActions instead of acting at once. The credit setter calls UpdateUserInREMOTE
' instead of queuing a trigger.
Imports System.Text
Imports MySqlConnector

Namespace ZentaLia
Partial Module ApiCore


    ''' <summary>
    ''' Retorn service personal fee Request
    ''' </summary>
    Friend Function API_GetServicePersonalFee(Params() As String) As Single
        ' Params(0) names the client. Spaces are trimmed before quotes, so ' "abc" ' becomes abc.
        ' Params(1) is read below with no length check, so callers must pass at least two values.
        Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
        If IsNothing(U) = False Then
            ' The service is resolved from Params(1) to a CustomServiceInfo. Its GUID then finds
            ' this client's own handler for that service.
            Dim SI As Settings.CustomServiceInfo = FindServiceIndex(Params(1).Trim(" "c).Trim(ControlChars.Quote))
            If IsNothing(SI) = False Then
                Dim CS As CurServiceInfo = FindServiceHandlerFromGUID(U, SI.GUID)

                If IsNothing(CS) = False Then
                    ' The value comes from the client's live service handler, not from the stored
                    ' ServicesWithPersonalFee entry.
                    Return CS.PersonalFee
                End If
            End If
        End If
        ' An unknown client, an unknown service, or a client without that service all give 0, the
        ' same as a real fee of zero.
        Return 0
    End Function

    ''' <summary>
    ''' Retorn service personal fee method
    ''' </summary>
    Friend Function API_GetServicePersonalFeeAlgoritm(Params() As String) As Integer
        Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
        If IsNothing(U) = False Then
            Dim SI As Settings.CustomServiceInfo = FindServiceIndex(Params(1).Trim(" "c).Trim(ControlChars.Quote))
            If IsNothing(SI) = False Then
                Dim CS As CurServiceInfo = FindServiceHandlerFromGUID(U, SI.GUID)

                If IsNothing(CS) = False Then
                    ' The algorithm enum goes to the script as its integer value. The fallback 0
                    ' below cannot be told apart from an enum member whose value is 0.
                    Return CType(CS.PersonalFeeAlgoritm, Integer)
                End If
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Set service personal fee
    ''' </summary>
    Friend Function API_SetServicePersonalFee(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            ' Four values are required: client, service, algorithm id and fee. A fifth, optional
            ' value is a number of days after which the fee is planned to be disabled.
            If Params.Length > 3 Then
                Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                If IsNothing(U) = False Then
                    ' This is an implicit String-to-Integer conversion. Non-numeric text throws
                    ' here, and nothing in this method catches it.
                    Dim PalgId As Integer = Params(2).Trim(" "c).Trim(ControlChars.Quote)
                    ' The decimal separator is normalised before the implicit conversion to
                    ' Single, so fees typed with either separator convert the same way.
                    Dim PFee As Single = Params(3).Trim(" "c).Trim(ControlChars.Quote).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                    Dim PlaneDisable As Boolean = False
                    ' Date.MaxValue together with PlaneDisable False means no disable is scheduled
                    ' unless a positive day count is given.
                    Dim PDisableTime As Date = Date.MaxValue
                    If Params.Length > 4 Then
                        ' The normalised text is written back into the caller's Params array.
                        Params(4) = Params(4).Trim(" "c).Trim(ControlChars.Quote).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNothing(Params(4)) = False Then
                            If IsNumeric(Params(4)) = True Then
                                ' Fractional days are allowed: "0.5" sets the disable time to Now
                                ' plus 12 hours. Zero, a negative value or non-numeric text leaves
                                ' PlaneDisable False.
                                If CType(Params(4), Single) > 0 Then
                                    PDisableTime = Now.AddDays(CType(Params(4), Single))
                                    PlaneDisable = True
                                End If
                            End If
                        End If
                    End If

                    Dim SI As Settings.CustomServiceInfo = FindServiceIndex(Params(1).Trim(" "c).Trim(ControlChars.Quote))
                    If IsNothing(SI) = False Then
                        ' The loop runs backwards, so removing an entry does not shift entries
                        ' still to be visited. Exit For stops at the first entry whose DstGUID
                        ' matches.
                        For i = U.Billing.ServicesWithPersonalFee.Count - 1 To 0 Step -1
                            Dim currSPF As User.BillingInfo.ServicesPersonalFee = U.Billing.ServicesWithPersonalFee(i)
                            If currSPF.DstGUID = SI.GUID Then
                                ' This tests the new algorithm in PalgId. A service without an entry
                                ' gets one after the loop.
                                If PalgId = CurServiceInfo.PersonalFeeAlgoritmType.AsInService Then
                                    ' Choosing AsInService removes the override, so the service's
                                    ' own fee applies again.
                                    U.Billing.ServicesWithPersonalFee.Remove(currSPF)
                                Else
                                    ' An existing override has all four fields replaced, including
                                    ' the disable time. That time is Date.MaxValue when no days
                                    ' were given.
                                    currSPF.PersonalFee = PFee
                                    currSPF.PersonalFeeAlgoritm = PalgId
                                    currSPF.PersonalFeeDisableTime = PDisableTime
                                    currSPF.PersonalFeePlaneDisable = PlaneDisable
                                End If
                                Exit For
                            End If
                        Next
                        ' A new entry is added only for a first-time override. The algorithm must
                        ' not be AsInService, and no entry for this GUID may be left after the
                        ' loop.
                        If PalgId <> CurServiceInfo.PersonalFeeAlgoritmType.AsInService AndAlso Not U.Billing.ServicesWithPersonalFee.Exists(Function(x) x.DstGUID = SI.GUID) Then U.Billing.ServicesWithPersonalFee.Add(New User.BillingInfo.ServicesPersonalFee(SI.GUID, PFee, PalgId, PlaneDisable, PDisableTime))
                        ' The live handler gets the same values as the stored entry, so readers
                        ' such as API_GetServicePersonalFee see the change at once.
                        Dim CS As CurServiceInfo = FindServiceHandlerFromGUID(U, SI.GUID)
                        If IsNothing(CS) = False Then
                            CS.PersonalFeeAlgoritm = PalgId
                            CS.PersonalFee = PFee
                            CS.PersonalFeePlaneDisable = PlaneDisable
                            ' The disable time is copied only when a disable is planned. Otherwise
                            ' the handler keeps its previous PersonalFeeDisableTime, with
                            ' PlaneDisable now False.
                            If CS.PersonalFeePlaneDisable = True Then
                                CS.PersonalFeeDisableTime = PDisableTime
                            End If
                        End If
                    End If
                    ' The log records the client-level U.Billing.PersonalFeeAlgoritm, not PalgId.
                    ' The method logs and returns True even when the service was not found.
                    WriteActionLog(InitiatorAction.ClientSetPersonalFee, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, CInt(U.Billing.PersonalFeeAlgoritm), U.Autorize.Client, "", "")
                    Return True
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Set personal credit
    ''' </summary>
    Friend Function API_SetPersonalCredit(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            ' Three values are required: client, credit algorithm id and credit amount. A fourth,
            ' optional value is a number of days until the planned disable.
            If Params.Length > 2 Then
                Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                If IsNothing(U) = False Then
                    ' The text becomes an Integer and is then cast to the enum. No range check is
                    ' made, so an integer outside the defined members is stored as is.
                    U.Billing.PersonalCreditAlgoritm = CType(CType(Params(1).Trim(" "c).Trim(ControlChars.Quote), Integer), User.BillingInfo.PersonalFeeOrCreditAlgoritmType)
                    ' The credit amount is parsed as Decimal after the decimal separator is
                    ' normalised. Invalid text throws, and this method does not catch it.
                    U.Billing.PersonalCredit = CType(Params(2).Trim(" "c).Trim(ControlChars.Quote).Replace(BadDecimalSeparator, GoodDecimalSeparator), Decimal)

                    ' PlaneDisable is reset before the optional value is read, so leaving out the
                    ' days clears any earlier planned disable. PersonalCreditDisableTime keeps its
                    ' old value.
                    U.Billing.PersonalCreditPlaneDisable = False
                    If Params.Length > 3 Then
                        Params(3) = Params(3).Trim(" "c).Trim(ControlChars.Quote).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNothing(Params(3)) = False Then
                            If IsNumeric(Params(3)) = True Then
                                ' For example, "3" sets the disable time to Now plus three days.
                                ' Zero or a negative value leaves the planned disable off.
                                If CType(Params(3), Single) > 0 Then
                                    U.Billing.PersonalCreditDisableTime = Now.AddDays(CType(Params(3), Single))
                                    U.Billing.PersonalCreditPlaneDisable = True
                                End If
                            End If
                        End If
                    End If

                    WriteActionLog(InitiatorAction.ClientSetPersonalCredit, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, CInt(U.Billing.PersonalCreditAlgoritm), U.Autorize.Client, "", "")

                    ' This setter pushes the changed client through UpdateUserInREMOTE, where the
                    ' other setters here queue an Edited trigger action.
                    UpdateUserInREMOTE(U, Nothing, -1)
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Split
    ''' </summary>
    Friend Function API_Split(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            ' Params(0) is the source text, Params(1) the delimiter and Params(2) the name of the
            ' target script variable.
            If Params.Length > 2 Then
                ' The target variable must exist and already hold an array. Otherwise the method
                ' returns False and changes nothing.
                Dim V As Core_Base.VariablesInfo = GetVariable(Params(2).Trim(" "c), SE)
                If IsNothing(V) = False Then
                    If IsNothing(V.Value) = False Then
                        If TypeOf (V.Value) Is Array Then
                            ' Params(0) is passed to GetVal first. The split then uses Params(0)
                            ' as it stands after that call.
                            GetVal(Params(0))
                            ' The delimiter loses its quotes but not its spaces, so " , " and ","
                            ' are different delimiters. The old array is replaced by the Split
                            ' result.
                            V.Value = Split(Params(0), Params(1).Trim(ControlChars.Quote))
                            Return True
                        End If
                    End If
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Join
    ''' </summary>
    Friend Function API_Join(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            ' Params(0) names a script variable holding an array, and Params(1) is the separator.
            If Params.Length > 1 Then
                Dim V As Core_Base.VariablesInfo = GetVariable(Params(0).Trim(" "c), SE)
                If IsNothing(V) = False Then
                    If IsNothing(V.Value) = False Then
                        If TypeOf (V.Value) Is Array Then
                            Dim StrList As New List(Of String)
                            ' Each element is turned into text and stripped of surrounding double
                            ' quotes, so the quoted strings stored by scripts join without their
                            ' quotes.
                            For Each itm In V.Value
                                StrList.Add(itm.ToString.Trim(ControlChars.Quote))
                            Next
                            ' The separator loses its surrounding quotes but keeps any spaces
                            ' inside them.
                            Dim str As String = MyJoin(StrList.ToArray, Params(1).Trim(ControlChars.Quote))
                            Return str
                        End If
                    End If
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Exec in cmd
    ''' </summary>
    Friend Function API_Exec(Params() As String) As Boolean

        If IsNothing(Params) = False Then
            ' Params(0) is the program, Params(1) its arguments, Params(2) an optional wait flag
            ' and Params(3) an optional hide flag.
            If Params.Length > 0 Then
                Dim Apostroph As Char = Chr(34)

                ' Params(0) is passed to GetVal before it is used as the file name.
                GetVal(Params(0))

                ' A one-element array is grown so that Params(1) exists. ReDim Preserve gives this
                ' method a new array, so the caller's array keeps its length.
                If Params.Length < 2 Then
                    ReDim Preserve Params(1)
                    Params(1) = ""
                End If
                ' Outer double quotes are trimmed, then single quotes become double quotes, so
                ' scripts can quote paths inside the arguments. For example, "'a b' c" becomes: "a
                ' b" c.
                Params(1) = Params(1).Trim(Apostroph).Replace("'", Apostroph)

                Dim myProcess As New Process
                Dim myProcessStartInfo As New ProcessStartInfo
                myProcessStartInfo.FileName = Params(0)
                myProcessStartInfo.Arguments = Params(1)

                If Params.Length > 3 Then
                    Params(3) = Params(3).Trim(Apostroph)
                    Dim hide As Boolean = False
                    ' TryParse accepts "True" or "False" in any letter case. Any other text leaves
                    ' hide False.
                    Boolean.TryParse(Params(3), hide)
                    If hide = True Then
                        ' In .NET, CreateNoWindow only takes effect when UseShellExecute is False,
                        ' so both are set together.
                        myProcessStartInfo.CreateNoWindow = True
                        myProcessStartInfo.UseShellExecute = False
                    End If
                End If

                myProcess.StartInfo = myProcessStartInfo

                myProcess.Start()
                ' The wait flag is read only after Start. Without it, the method returns as soon
                ' as the process has been launched.
                If Params.Length > 2 Then
                    Params(2) = Params(2).Trim(Apostroph)
                    Dim wait As Boolean = False
                    Boolean.TryParse(Params(2), wait)
                    If wait = True Then
                        ' Waiting polls HasExited every millisecond, which blocks the calling
                        ' script thread until the child process ends.
                        Do Until myProcess.HasExited = True
                            Threading.Thread.Sleep(1)
                        Loop
                    End If
                End If
                ' Dispose releases the Process object's resources. It does not stop the started
                ' program.
                myProcess.Dispose()
            End If

        End If

        ' Every path returns False, including after a successful start.
        Return False
    End Function

    ''' <summary>
    ''' Set user last subscription fee time
    ''' </summary>
    Friend Function API_SetLastSubscriptionFeeTime(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                ' The date must pass IsDate before CDate is applied. An unparsable date makes the
                ' method return without doing anything.
                If IsDate(Params(1).Trim(" "c).Trim(ControlChars.Quote)) = True Then
                    Dim NFT As Date = CDate(Params(1).Trim(" "c).Trim(ControlChars.Quote))
                    ' This lookup uses FindUSRindex, not the FindUSRindex2 that the fee and phone
                    ' functions use.
                    Dim U As User = FindUSRindex(Params(0).Trim(" "c).Trim(ControlChars.Quote), False, -1, False, -1)
                    If IsNothing(U) = False Then

                        Dim sb As New Text.StringBuilder
                        AddArgsToString(sb, {CStr(DateToBinary(NFT))})

                        If TEST_SVC = True Then
                            AddArgsToString(sb, {CStr(U.Autorize.ShortGUID)})
                        End If

                        ' SetLastFeeDate makes the change, with the Script initiator and this
                        ' engine's GUID.
                        SetLastFeeDate(U, NFT, True, InitiatorType.Script, SE.GUID, False, Nothing)
                    End If
                End If
            End If

        End If

        ' Every path returns False, whether or not the fee date was set.
        Return False
    End Function

    ''' <summary>
    ''' Set client ICQ
    ''' </summary>
    Friend Function API_SetClientICQ(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim U As User = FindUSRindex(Params(0).Trim(" "c).Trim(ControlChars.Quote), False, -1, False, -1)
                If IsNothing(U) = False Then
                    ' The old value is compared before it is overwritten. The log entry and the
                    ' Edited trigger happen only on a real change, but True is returned either
                    ' way.
                    Dim SetTrigger As Boolean = U.PersonalInfo.ICQ <> Params(1).Trim(" "c).Trim(ControlChars.Quote)
                    U.PersonalInfo.ICQ = Params(1).Trim(" "c).Trim(ControlChars.Quote)
                    If SetTrigger = True Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                        ' The Edited action is only queued on MyParams.TriggerActions and is not
                        ' run inside this call.
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Get client mail
    ''' </summary>
    Friend Function API_GetClientMail(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                ' While the engine runs a remove-user trigger, the client is looked up among
                ' removed clients with FindRemovedUSRindex2.
                If SE.FromRemoveUserTrigger = False Then
                    Dim U As User = FindUSRindex(Params(0).Trim(" "c).Trim(ControlChars.Quote), False, -1, False, -1)
                    If IsNothing(U) = False Then
                        ' The value is wrapped in double quotes so the script gets a string
                        ' literal. For example, a@b comes back as "a@b".
                        Return ControlChars.Quote & U.PersonalInfo.Mail & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.Mail & ControlChars.Quote
                    End If
                End If

            End If
        End If

        ' A missing client, or a call with no values, gives an empty quoted string.
        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Get client ICQ
    ''' </summary>
    Friend Function API_GetClientICQ(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                ' As with mail, the search list depends on whether the engine runs from a
                ' remove-user trigger.
                If SE.FromRemoveUserTrigger = False Then
                    Dim U As User = FindUSRindex(Params(0).Trim(" "c).Trim(ControlChars.Quote), False, -1, False, -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.ICQ & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.ICQ & ControlChars.Quote
                    End If
                End If

            End If
        End If

        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Set client mail
    ''' </summary>
    Friend Function API_SetClientMail(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim CurIP As String = ""
                CurIP = Params(0).Trim(" "c).Trim(ControlChars.Quote)
                ' Here Params(0) is the client's IP address, not its identifier. ConvertIPtoINT
                ' gives its integer form.
                Dim IPint As Integer = ConvertIPtoINT(CurIP)
                Dim U As User
                ' Comparing an Integer with Nothing compares it with 0. A converted value of 0
                ' falls back to the text-based FindUserFromIP_old.
                If IPint <> Nothing Then
                    U = FindUserFromIP2(IPint, 0, Nothing, False, -1, Nothing, False, -1, False)
                Else
                    U = FindUserFromIP_old(CurIP, 0, Nothing, Nothing, -1, True)
                End If

                If IsNothing(U) = False Then
                    ' The log entry is written before the field changes, and no check is made for
                    ' an unchanged value.
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                    U.PersonalInfo.Mail = Params(1).Trim(" "c).Trim(ControlChars.Quote)
                    ' The Edited action is queued, not run, and is added even when the mail is
                    ' unchanged.
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If

            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Returns the Passport field in quotes. Like the other getters, it searches removed clients
    ''' during a remove-user trigger.
    ''' </summary>
    Friend Function API_GetClientPassport(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim U As User = FindUSRindex(Params(0).Trim(" "c).Trim(ControlChars.Quote), False, -1, False, -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.Passport & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.Passport & ControlChars.Quote
                    End If
                End If

            End If
        End If

        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Finds the client by IP address in the same way as API_SetClientMail, then sets Passport. It
    ''' queues an Edited action whose flag array differs from the mail setter's in the third
    ''' element.
    ''' </summary>
    Friend Function API_SetClientPassport(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim CurIP As String = ""
                CurIP = Params(0).Trim(" "c).Trim(ControlChars.Quote)
                Dim IPint As Integer = ConvertIPtoINT(CurIP)
                Dim U As User
                If IPint <> Nothing Then
                    U = FindUserFromIP2(IPint, 0, Nothing, False, -1, Nothing, False, -1, False)
                Else
                    U = FindUserFromIP_old(CurIP, 0, Nothing, Nothing, -1, True)
                End If

                If IsNothing(U) = False Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                    U.PersonalInfo.Passport = Params(1).Trim(" "c).Trim(ControlChars.Quote)
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, True, False, True}))
                    Return True
                End If

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Set client phone
    ''' </summary>
    Friend Function API_SetClientPhone(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                ' Params(0) is the client identifier, found through FindUSRindex2, unlike the
                ' IP-based mail and passport setters.
                Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                If IsNothing(U) = False Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                    ' The mobile number is replaced without any format check. Log and trigger
                    ' happen even if the value is unchanged.
                    U.PersonalInfo.MobileTel = Params(1).Trim(" "c).Trim(ControlChars.Quote)
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Get client phone
    ''' </summary>
    Friend Function API_GetClientPhone(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    ' Returns MobileTel in quotes, reading removed clients during a remove-user
                    ' trigger.
                    Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.MobileTel & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.MobileTel & ControlChars.Quote
                    End If
                End If


            End If
        End If

        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Same flow as API_SetClientPhone, but it writes HomeTel.
    ''' </summary>
    Friend Function API_SetClientPhone2(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                If IsNothing(U) = False Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                    U.PersonalInfo.HomeTel = Params(1).Trim(" "c).Trim(ControlChars.Quote)
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Get client phone
    ''' </summary>
    Friend Function API_GetClientPhone2(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    ' Returns HomeTel in quotes, the read counterpart of API_SetClientPhone2.
                    Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.HomeTel & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.PersonalInfo.HomeTel & ControlChars.Quote
                    End If
                End If
            End If
        End If

        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Get client password
    ''' </summary>
    Friend Function API_GetClientPassword(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                    If IsNothing(U) = False Then
                        ' The stored Pass value is returned exactly as held, wrapped in quotes.
                        Return ControlChars.Quote & U.Autorize.Pass & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.Autorize.Pass & ControlChars.Quote
                    End If
                End If


            End If
        End If

        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Set client password
    ''' </summary>
    Friend Function API_SetClientPassword(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                If IsNothing(U) = False Then

                    ' preClientEditedNetIdent_Trigger runs while U still holds the old password,
                    ' before the log entry and the change.
                    preClientEditedNetIdent_Trigger(U)

                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                    ' The password text is stored as given, with spaces and quotes trimmed.
                    U.Autorize.Pass = Params(1).Trim(" "c).Trim(ControlChars.Quote)
                    ' The queued Edited action uses a flag array that differs from the contact
                    ' setters' in the last element.
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, True, True, False}))

                    Return True
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Set client mac
    ''' </summary>
    Friend Function API_SetClientMAC(Params() As String, SE As ScriptEngine) As Boolean

        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim CurMAC As String = Params(1).Trim(" "c).Trim(ControlChars.Quote)
                Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                If IsNothing(U) = False Then

                    ' preClientEditedNetIdent_Trigger runs before the duplicate-MAC check, so it
                    ' has already run even when the method returns False below.
                    preClientEditedNetIdent_Trigger(U)

                    Dim l As Long = 0
                    ' Only text longer than 11 characters is parsed. Colons are removed, so
                    ' "AA:BB:CC:DD:EE:FF" becomes the hex string "AABBCCDDEEFF". A parse failure
                    ' is swallowed and leaves l at 0.
                    If CurMAC.Length > 11 Then
                        Try
                            l = Long.Parse(CurMAC.Replace(":", ""), Globalization.NumberStyles.HexNumber)
                        Catch ex As Exception
                        End Try
                    End If
                    Dim ir As Integer = -1
                    ' Comparing l with Nothing compares it with 0. Short or unparsable MACs use
                    ' the text-based FindUSRindexFromMAC_old.
                    If l <> Nothing Then
                        ir = FindUSRindexFromMAC2(l, Nothing)
                    Else
                        ir = FindUSRindexFromMAC_old(CurMAC, Nothing)
                    End If

                    ' Any client already holding this MAC blocks the change, including U itself.
                    ' Setting a client's current MAC again therefore returns False.
                    If ir > -1 Then
                        Return False
                    End If

                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                    ' SetMac gets the trimmed MAC text, not the parsed number.
                    U.Autorize.SetMac(Params(1).Trim(" "c).Trim(ControlChars.Quote), 0)

                    ' When the tariff allows static MACs only, DropDynamicARP is set on the client
                    ' after the MAC changes.
                    If U.Billing.Tarif.MakeStaticMACOnly = True Then
                        U.Billing.DropDynamicARP = True
                    End If
                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, True, True, False}))

                    Return True
                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Get client mac
    ''' </summary>
    Friend Function API_GetClientMAC(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                    If IsNothing(U) = False Then
                        ' Only the first IP_MAC entry's MAC is returned. This relies on IP_MAC
                        ' having at least one entry, which API_SetClientIP preserves.
                        Return ControlChars.Quote & U.Autorize.IP_MAC(0).MAC & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Return ControlChars.Quote & U.Autorize.IP_MAC(0).MAC & ControlChars.Quote
                    End If
                End If


            End If
        End If

        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Get client ip
    ''' </summary>
    Friend Function API_GetClientIP(Params() As String, SE As ScriptEngine) As String

        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                    If IsNothing(U) = False Then
                        Dim sb As New System.Text.StringBuilder
                        For i = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            ' Entries whose IP is five characters or fewer are skipped, which
                            ' includes the empty placeholder entries.
                            If U.Autorize.IP_MAC(i).IP.Length > 5 Then
                                sb.Append(U.Autorize.IP_MAC(i).IP & ";")
                            End If
                        Next
                        Return ControlChars.Quote & sb.ToString.TrimEnd(";"c) & ControlChars.Quote
                    End If
                Else
                    Dim U As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), -1)
                    If IsNothing(U) = False Then
                        Dim sb As New System.Text.StringBuilder
                        For i = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            If U.Autorize.IP_MAC(i).IP.Length > 5 Then
                                ' In the removed-client branch, any trailing semicolon is stripped
                                ' from each IP before the separator is added.
                                sb.Append(U.Autorize.IP_MAC(i).IP.TrimEnd(";"c) & ";")
                            End If
                        Next
                        Return ControlChars.Quote & sb.ToString.TrimEnd(";"c) & ControlChars.Quote
                    End If
                End If
            End If
        End If

        Return ControlChars.Quote & ControlChars.Quote
    End Function

    ''' <summary>
    ''' Set client ip
    ''' </summary>
    Friend Function API_SetClientIP(Params() As String, SE As ScriptEngine) As Boolean
        ' The whole update runs inside Try. Any exception is logged and False is returned, but
        ' changes made before the failure stay in place.
        Try


            If IsNothing(Params) = False Then
                If Params.Length > 1 Then
                    Dim U As User = FindUSRindex2(Params(0).Trim(" "c).Trim(ControlChars.Quote), Nothing, False, -1, False)
                    If IsNothing(U) = False Then
                        preClientEditedNetIdent_Trigger(U)

                        ' The DHCP pool GUID is looked up once and used for every SetPool call
                        ' below.
                        Dim dhCachePoolGUID As Long = FindDHCPPoolGUIDFromClient(U)
                        ' The client's current first address is released in the pool before the
                        ' list is rebuilt.
                        SetPool(U.Autorize.IP_MAC(0).IP, False, dhCachePoolGUID)

                        Dim IpList As New List(Of String)
                        ' Each value from Params(1) on may hold several addresses separated by
                        ' ';'.
                        For i = 1 To Params.Length - 1
                            GetVal(Params(i))
                            Dim sp() As String = Params(i).Split(";")
                            For Each currIP As String In sp
                                currIP = currIP.Trim
                                If currIP.Length > 6 And currIP.Length < 16 Then
                                    IpList.Add(currIP)
                                End If
                            Next
                        Next

                        For i = 0 To IpList.Count - 1
                            ' Placeholder entries are added when the new list is longer than the
                            ' current one. Old entries beyond the new list's length are released
                            ' and removed after the loop.
                            If U.Autorize.IP_MAC.Count <= i Then
                                ' Placeholder entries are created with empty values and owned by
                                ' U. The next line fills in the IP.
                                Dim IPM As New Settings.IP_MAC_Info("", "", 0, "", 0, U)
                                If IsNothing(IPM) = False Then
                                    U.Autorize.IP_MAC.Add(IPM)
                                End If
                            End If
                            U.Autorize.IP_MAC(i).IP = IpList(i).Trim(" "c).Trim(ControlChars.Quote)
                            ' On every iteration this marks the first entry's address as taken in
                            ' the pool.
                            SetPool(U.Autorize.IP_MAC(0).IP, True, dhCachePoolGUID)
                        Next
                        ' Entries are removed from the end down to index Math.Max(IpList.Count,
                        ' 1), releasing each address first. With three entries and one new IP,
                        ' indices 2 and 1 go. Entry 0 is never removed here.
                        For i = U.Autorize.IP_MAC.Count - 1 To Math.Max(IpList.Count, 1) Step -1
                            SetPool(U.Autorize.IP_MAC(i).IP, False, dhCachePoolGUID)
                            U.Autorize.IP_MAC.RemoveAt(i)
                        Next

                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client, "", "")
                        ' This ensures IP_MAC is never empty, because getters such as
                        ' API_GetClientMAC read IP_MAC(0).
                        If U.Autorize.IP_MAC.Count = 0 Then
                            U.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, U))
                        End If
                        ' An Edited action with all flags False is queued, followed by a NetIdent
                        ' action for the same client.
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Edited, {False, False, False, False}))
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.NetIdent))
                        ' RefreshWorkparams runs for the client's tariff and group after the
                        ' address changes.
                        RefreshWorkparams(U.Billing.Tarif, U.Billing.Group)
                        Return True
                    End If

                End If
            End If
        Catch ex As Exception
            ' The exception is passed to ErrorToLog, and the method then falls through to return
            ' False.
            ErrorToLog(ex, "", True, False, False)
        End Try

        Return False
    End Function


End Module
End Namespace
