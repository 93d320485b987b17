' Script-callable functions that read and change fields of one client record. Each takes a string
' array whose first element identifies the client, except SetLimits, which takes client
' identifiers from the third element on. Arguments are trimmed of spaces and then of double
' quotes, and the client is found with FindUSRindex2; most getters switch to FindRemovedUSRindex2
' when the calling ScriptEngine runs from a remove-user trigger. Getters wrap the value in double
' quotes, or return an empty quoted string or a sentinel date when nothing matches. Most setters
' log a ClientEdited action tagged with the script's GUID and queue an Edited TriggerActionInfo in
' MyParams.TriggerActions; the IP and contract setters also refresh work parameters for the
' client's tariff and group.
Namespace ZentaLia
Partial Module ApiCore

    Friend Function API_SetClientIP(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Try
            If IsNothing(Params) = False Then
                If Params.Length > 1 Then
                    ' The double trim turns an argument such as  "abc"  into abc, but spaces
                    ' inside the quotes stay, so " abc " keeps its inner spaces.
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then
                        ' Fired before the address changes, while the entry still holds the old
                        ' IP.
                        Core_Base.preClientEditedNetIdent_Trigger(UserIDX)
                        ' Looked up once, before the address changes, and reused for both SetPool
                        ' calls so they refer to the same pool.
                        Dim PoolGUID As Long = FindDHCPPoolGUIDFromClient(UserIDX)
                        ' Called with False for the address being replaced and, after the loop,
                        ' with True for the new one, so the pool sees both ends of the change in
                        ' that order.
                        Core_Base.SetPool(UserIDX.Autorize.IP_MAC(0).IP, False, PoolGUID)
                        ' Each later parameter overwrites the earlier one, so only the last
                        ' survives.
                        For I As Integer = 1 To Params.Length - 1
                            UserIDX.Autorize.IP_MAC(0).IP = Params(I).Trim(" ").Trim("""")
                        Next
                        Core_Base.SetPool(UserIDX.Autorize.IP_MAC(0).IP, True, PoolGUID)
                        Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                        ' Keeps the IP_MAC list from being left empty; the added entry holds blank
                        ' strings and zeros.
                        If UserIDX.Autorize.IP_MAC.Count = 0 Then UserIDX.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, UserIDX))
                        ' Two triggers are queued: an Edited one with all four flags False, and a
                        ' NetIdent one for the changed address.
                        MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, False, False, False))
                        MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.NetIdent))
                        Core_Base.RefreshWorkparams(UserIDX.Billing.Tarif, UserIDX.Billing.Group)
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Params(0) is the client, and the optional Params(1) picks the pool. A numeric value is used
    ''' directly as the pool GUID; anything else is looked up as a pool name in MyParams.DHCPPools.
    ''' With no pool argument, or a name that is not found, NewPool stays 0. Unlike API_SetClientIP,
    ''' no action log entry or trigger is written here. An empty array makes Params(0) throw, which
    ''' the Catch logs and turns into False.
    ''' </summary>
    Friend Function API_RenewClientIP(ByVal Params() As String) As Boolean
        Try
            If IsNothing(Params) = False Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Dim NewPool As Long = 0
                    If Params.Length > 1 Then
                        Params(1) = Params(1).Trim(" ").Trim("""")
                        If IsNumeric(Params(1)) Then
                            ' Implicit string-to-Long conversion; for example, "12" yields pool
                            ' GUID 12.
                            NewPool = Params(1)
                        Else
                            Dim Index As Integer = FindDHCPPoolIndexFromName(Params(1))
                            ' Index -1 means no pool has that name, so NewPool keeps 0.
                            If Index > -1 Then NewPool = MyParams.DHCPPools(Index).GUID
                        End If
                    End If
                    ' RenewClientIP does the reassignment; this wrapper only resolves the client
                    ' and the pool argument.
                    RenewClientIP(UserIDX, NewPool, -1)
                    If UserIDX.Autorize.IP_MAC.Count = 0 Then UserIDX.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, UserIDX))
                    Core_Base.RefreshWorkparams(UserIDX.Billing.Tarif, UserIDX.Billing.Group)
                    Return True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Stores Params(1) as the address and returns True for any found client. The log entry and the
    ''' Edited trigger are written only when the new value differs from the stored one, so repeating
    ''' the same address is silent. There is no Try block here, so exceptions reach the caller.
    ''' </summary>
    Friend Function API_SetClientAddress(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    ' Compares before the overwrite on the next line. For example, stored Main 1
                    ' and the argument  "Main 1"  trim to equal values, so nothing is logged.
                    Dim PriorTarget As Boolean = UserIDX.PersonalInfo.Address <> Params(1).Trim(" ").Trim("""")
                    UserIDX.PersonalInfo.Address = Params(1).Trim(" ").Trim("""")
                    ' Address components are rebuilt from the new text even when it is unchanged.
                    SetAddressComponents(UserIDX, UserIDX.PersonalInfo.Address)
                    If PriorTarget Then
                        Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' When the script runs from a remove-user trigger, the client is searched with
    ''' FindRemovedUSRindex2 instead of FindUSRindex2; the later getters that take a ScriptEngine
    ''' repeat this pattern. The address comes back quoted, so Main 1 becomes "Main 1".
    ''' </summary>
    Friend Function API_GetClientAddress(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.PersonalInfo.Address & """"
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.PersonalInfo.Address & """"
                End If
            End If
        End If
        ' Two quote characters, giving the script an empty quoted value.
        Return """"""
    End Function

    ''' <summary>
    ''' Same as API_SetClientAddress, but for Address2, and without rebuilding address components.
    ''' </summary>
    Friend Function API_SetClientAddress2(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Dim PriorTarget As Boolean = UserIDX.PersonalInfo.Address2 <> Params(1).Trim(" ").Trim("""")
                    UserIDX.PersonalInfo.Address2 = Params(1).Trim(" ").Trim("""")
                    If PriorTarget Then
                        Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads Address2 with the same active-or-removed lookup and quoting as API_GetClientAddress.
    ''' </summary>
    Friend Function API_GetClientAddress2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.PersonalInfo.Address2 & """"
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.PersonalInfo.Address2 & """"
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Unlike the address setters, the log entry and the Edited trigger are written on every call,
    ''' even when FIO2 already holds the value. The log is written before the field changes.
    ''' </summary>
    Friend Function API_SetClientFIO(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                    UserIDX.PersonalInfo.FIO2 = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills the script variable named Arr with SecondName, Name and ThirdName at indexes 0, 1 and
    ''' 2. The variable must already hold an array; a missing variable, a Nothing value or a
    ''' non-array value is left untouched. Errors are logged, not raised, so API_GetClientFIO still
    ''' returns FIO2.
    ''' </summary>
    Private Sub ReturnFIOtoArray(Arr As String, Usr As User, SE As ScriptEngine)

        Try
            Dim VAR As VariablesInfo = GetVariable(Arr, SE)
            If IsNothing(VAR) = False Then
                If IsNothing(VAR.Value) = False Then
                    If TypeOf (VAR.Value) Is Array = True Then
                        ' An upper bound of 2 means three slots. A smaller array, such as one with
                        ' two elements (UBound 1), is replaced by a new three-element Object array
                        ' before filling.
                        If UBound(VAR.Value) < 2 Then VAR.Value = New Object(2) {}
                        VAR.Value(0) = Usr.PersonalInfo.SecondName
                        VAR.Value(1) = Usr.PersonalInfo.Name
                        VAR.Value(2) = Usr.PersonalInfo.ThirdName
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns FIO2 in quotes. An optional Params(1) names a script array variable that
    ''' additionally receives the name parts through ReturnFIOtoArray.
    ''' </summary>
    Friend Function API_GetClientFIO(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then
                        If Params.Length > 1 Then ReturnFIOtoArray(Params(1).Trim(" ").Trim(""""), UserIDX, SE)
                        Return """" & UserIDX.PersonalInfo.FIO2 & """"
                    End If
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then
                        If Params.Length > 1 Then ReturnFIOtoArray(Params(1).Trim(" ").Trim(""""), UserIDX, SE)
                        Return """" & UserIDX.PersonalInfo.FIO2 & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Puts the client's billing prefix in front of the contract; for example, prefix A- and
    ''' contract 17 give "A-17".
    ''' </summary>
    Friend Function API_GetClientContract(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.Billing.MyContractPreffix & UserIDX.PersonalInfo.Contract & """"
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.Billing.MyContractPreffix & UserIDX.PersonalInfo.Contract & """"
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Returns False when FindUSRIndexFromContract finds a client for the new contract value, so a
    ''' value already held by a client found there is not assigned again. On success it logs,
    ''' assigns, queues Edited and refreshes work parameters.
    ''' </summary>
    Friend Function API_SetClientContract(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Dim USRtmp As User = FindUSRIndexFromContract(Params(1).Trim(" ").Trim(""""))
                    If IsNothing(USRtmp) Then
                        ' Logged before the field is assigned.
                        Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                        UserIDX.PersonalInfo.Contract = Params(1).Trim(" ").Trim("""")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                        Core_Base.RefreshWorkparams(UserIDX.Billing.Tarif, UserIDX.Billing.Group)
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the _Contract member as it is, with no prefix added, unlike API_GetClientContract.
    ''' </summary>
    Friend Function API_GetClientContract2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.PersonalInfo._Contract & """"
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.PersonalInfo._Contract & """"
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Logs and queues Edited on every call, then assigns the trimmed Params(1) to Billing.Priority
    ''' with no Try block around it.
    ''' </summary>
    Friend Function API_SetClientPriority(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                    UserIDX.Billing.Priority = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Priority is concatenated between quotes, so a value of 3 comes back as "3".
    ''' </summary>
    Friend Function API_GetClientPriority(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.Billing.Priority & """"
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.Billing.Priority & """"
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Returns BurstTime in quotes, using the active-or-removed lookup.
    ''' </summary>
    Friend Function API_GetClientBursTime(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.Billing.BurstTime & """"
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then Return """" & UserIDX.Billing.BurstTime & """"
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Same flow as API_SetClientPriority, assigning BurstTime.
    ''' </summary>
    Friend Function API_SetClientBursTime(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                    UserIDX.Billing.BurstTime = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes no ScriptEngine, so it searches only with FindUSRindex2, even during a remove-user
    ''' trigger.
    ''' </summary>
    Friend Function API_GetClientBursProz(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then Return """" & UserIDX.Billing.BurstProz & """"
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Same flow as API_SetClientPriority, assigning BurstProz.
    ''' </summary>
    Friend Function API_SetClientBursProz(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                    UserIDX.Billing.BurstProz = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Date1 receives the trimmed text without an IsDate check, unlike API_SetClientDate2.
    ''' </summary>
    Friend Function API_SetClientDate1(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                    UserIDX.Autorize.Date1 = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' A Date1 that IsDate rejects is reported as DateTime.MinValue, and the same value is returned
    ''' when no client matches. ReturnDate formats every result.
    ''' </summary>
    Friend Function API_GetClientDate1(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then
                        If IsDate(UserIDX.Autorize.Date1) Then
                            Return ReturnDate(UserIDX.Autorize.Date1)
                        Else
                            Return ReturnDate(DateTime.MinValue)
                        End If
                    End If
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then
                        If IsDate(UserIDX.Autorize.Date1) Then
                            Return ReturnDate(UserIDX.Autorize.Date1)
                        Else
                            Return ReturnDate(DateTime.MinValue)
                        End If
                    End If
                End If
            End If
        End If
        Return ReturnDate(DateTime.MinValue)
    End Function

    ''' <summary>
    ''' Date2 changes only when the argument passes IsDate; otherwise the old value stays, but the
    ''' log entry, the Edited trigger and the True result still happen.
    ''' </summary>
    Friend Function API_SetClientDate2(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                    If IsDate(Params(1).Trim(" ").Trim("""")) Then UserIDX.Autorize.Date2 = Params(1).Trim(" ").Trim("""")
                    MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Mirrors API_GetClientDate1 but reads Date2, and the fallback is DateTime.MaxValue rather
    ''' than MinValue.
    ''' </summary>
    Friend Function API_GetClientDate2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                    If IsNothing(UserIDX) = False Then
                        If IsDate(UserIDX.Autorize.Date2) Then
                            Return ReturnDate(UserIDX.Autorize.Date2)
                        Else
                            Return ReturnDate(DateTime.MaxValue)
                        End If
                    End If
                Else
                    Dim UserIDX As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""), -1)
                    If IsNothing(UserIDX) = False Then
                        If IsDate(UserIDX.Autorize.Date2) Then
                            Return ReturnDate(UserIDX.Autorize.Date2)
                        Else
                            Return ReturnDate(DateTime.MaxValue)
                        End If
                    End If
                End If
            End If
        End If
        Return ReturnDate(DateTime.MaxValue)
    End Function

    ''' <summary>
    ''' Returns StopedDate only when StatusON2 is False and the date is fewer than 9999 days back.
    ''' Anything else, including a client that is not found, gives DateTime.MaxValue.
    ''' </summary>
    Friend Function API_GetStopTime(ByVal Params() As String) As String 'получаем время последней остановки интернета
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim UserIDX As User = FindUSRindex2(Params(0).Trim(" ").Trim(""""), Nothing, False)
                If IsNothing(UserIDX) = False Then
                    ' A StopedDate left at DateTime.MinValue is hundreds of thousands of days old,
                    ' so it fails the 9999-day test and MaxValue is returned. A future date gives
                    ' negative days and passes. The And operator evaluates both sides.
                    If (Now - UserIDX.Billing.StopedDate).TotalDays < 9999 And UserIDX.Billing.StatusON2 = False Then
                        Return ReturnDate(UserIDX.Billing.StopedDate)
                    Else
                        Return ReturnDate(DateTime.MaxValue)
                    End If
                End If
            End If
        End If
        Return ReturnDate(DateTime.MaxValue)
    End Function

    ''' <summary>
    ''' Params(0) is the Rx limit, Params(1) the Tx limit, and Params(2) onward are client
    ''' identifiers. Fewer than three elements return False. An exception is logged and also returns
    ''' False.
    ''' </summary>
    Friend Function API_SetLimits(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Dim Result As Boolean = False
        Try
            If IsNothing(Params) = False Then
                If Params.Length > 2 Then
                    ' The same Rx and Tx apply to every listed client. Identifiers that match no
                    ' client are skipped without failing the call.
                    For I As Integer = 2 To Params.Length - 1
                        Dim UserIDX As User = FindUSRindex2(Params(I).Trim(" ").Trim(""""), Nothing, False)
                        If IsNothing(UserIDX) = False Then
                            Core_Base.WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserIDX.Autorize.ShortGUID, Nothing, UserIDX.Autorize.Client, "", "")
                            Dim Rx As String = Params(0).Trim(" ").Trim("""")
                            Dim Tx As String = Params(1).Trim(" ").Trim("""")
                            ' The value -1 keeps the current limit. So ("1024", "-1", "a", "b")
                            ' sets TopRx to 1024 for a and b and leaves TopTx unchanged.
                            If Rx <> "-1" Then UserIDX.Billing.TopRx = Rx
                            If Tx <> "-1" Then UserIDX.Billing.TopTx = Tx
                            MyParams.TriggerActions.Add(New TriggerActionInfo(UserIDX, TriggerAction.Edited, False, True, True, True))
                            Result = True
                        End If
                    Next
                    ' True when at least one client matched. Unlike the IP and contract setters,
                    ' no RefreshWorkparams call is made.
                    Return Result
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

End Module
End Namespace
