' Exposes client record fields to the script engine: each function takes the script's argument
' strings, strips surrounding spaces and then double quotes, resolves the first client argument
' through FindUSRindex2 and reads or writes one field of the shared User object. Getters return
' the value wrapped in double quotes, or an empty quoted string of two quote characters when
' arguments or the client are missing. Most getters switch to FindRemovedUSRindex2 when the engine
' runs from a remove-user trigger, so a deleted client's data can still be read. Setters change
' the user, mostly write a ClientEdited action log entry tagged with the script's GUID, and append
' an Edited entry to MyParams.TriggerActions. Calls touching IP, contract, tariff or group also
' call RefreshWorkparams with the user's current tariff and group, and the batch setters take the
' value first and any number of clients after it.
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.FileIO
Imports MikroTikPPPOE

Namespace ZentaLia
Partial Module ApiCore
    ''' <summary>
    ''' Params(0) is the client and the optional Params(1) is a DHCP pool given by GUID or by name.
    ''' Returns True once the renewal path has run for a found client, and False for a missing
    ''' client, a null array or any exception.
    ''' </summary>
    Friend Function API_RenewClientIP(ByVal Params() As String) As Boolean
        Try
            If Not IsNothing(Params) Then
                Dim User As User
                ' Spaces are trimmed before quotes, so `  "abc"  ` becomes abc, but `" abc "`
                ' keeps its inner spaces because the quote is the first character when the space
                ' trim runs.
                User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    Dim PoolGUID As Long = 0
                    If Params.Length > 1 Then
                        ' The trimmed value is written back into the caller's array, so the script
                        ' engine sees the cleaned string afterwards.
                        Params(1) = Params(1).Trim(" "c).Trim(""""c)
                        ' A numeric argument such as "42" is used directly as the pool GUID;
                        ' anything else, for example "Pool A", is looked up by name in
                        ' MyParams.DHCPPools.
                        If IsNumeric(Params(1)) Then
                            PoolGUID = CLng(Params(1))
                        Else
                            Dim PoolIndex As Integer = FindDHCPPoolIndexFromName(Params(1))
                            ' An unknown pool name leaves PoolGUID at 0, the same value used when
                            ' no pool argument is passed at all.
                            If PoolIndex > -1 Then
                                PoolGUID = MyParams.DHCPPools(PoolIndex).GUID
                            End If
                        End If
                    End If
                    RenewClientIP(User, PoolGUID, -1)
                    ' After renewal the user must have at least one IP_MAC entry, so an empty list
                    ' gets one placeholder record with blank strings and zeros that points back to
                    ' this user.
                    If User.Autorize.IP_MAC.Count = 0 Then
                        User.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, User))
                    End If
                    ' Parameters are refreshed for the user's tariff and group after the address
                    ' change, not before it.
                    RefreshWorkparams(User.Billing.Tarif, User.Billing.Group)
                    Return True
                End If
            End If
        Catch ex As Exception
            ' Failures such as an empty Params array, where Params(0) does not exist, end here;
            ' they are logged and the function falls through to return False.
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Params(0) is the client and Params(1) the new address; fewer than two arguments or an
    ''' unknown client returns False without touching anything.
    ''' </summary>
    Friend Function API_SetClientAddress(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Dim Changed As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    ' The comparison is made before the assignment, so Changed is True only when
                    ' the trimmed text differs from the stored address.
                    Changed = (User.PersonalInfo.Address <> Params(1).Trim(" "c).Trim(""""c))
                    User.PersonalInfo.Address = Params(1).Trim(" "c).Trim(""""c)
                    ' Address components are recomputed on every call, even when the address text
                    ' is unchanged.
                    SetAddressComponents(User, User.PersonalInfo.Address)
                    ' The log entry and the Edited trigger are written only when the address
                    ' really changed; an identical value still returns True.
                    If Changed Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the address in quotes; when the script runs from a remove-user trigger the client is
    ''' searched among removed users instead of active ones.
    ''' </summary>
    Friend Function API_GetClientAddress(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Return """" & User.PersonalInfo.Address & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Return """" & User.PersonalInfo.Address & """"
                    End If

                End If
            End If
        End If
        ' Reached for a null or empty Params array or an unknown client, and yields the
        ' two-character empty quoted string.
        Return """"""
    End Function
    ''' <summary>
    ''' Same flow as API_SetClientAddress for the second address field, except that no address
    ''' components are recomputed.
    ''' </summary>
    Friend Function API_SetClientAddress2(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Dim Changed As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    Changed = (User.PersonalInfo.Address2 <> Params(1).Trim(" "c).Trim(""""c))
                    User.PersonalInfo.Address2 = Params(1).Trim(" "c).Trim(""""c)
                    If Changed Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Mirror of API_GetClientAddress for Address2, including the removed-user lookup and the empty
    ''' quoted fallback.
    ''' </summary>
    Friend Function API_GetClientAddress2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Return """" & User.PersonalInfo.Address2 & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Return """" & User.PersonalInfo.Address2 & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Writes the full-name field FIO2; unlike the address setters, the log entry and the Edited
    ''' trigger are written on every call, even when the name is unchanged.
    ''' </summary>
    Friend Function API_SetClientFIO(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                    User.PersonalInfo.FIO2 = Params(1).Trim(" "c).Trim(""""c)
                    MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Copies the three name parts into the script variable named by Arr, so one call can return
    ''' both the full name and its split parts.
    ''' </summary>
    Private Sub ReturnFIOtoArray(ByVal Arr As String, ByVal Usr As User, ByVal SE As ScriptEngine)
        Try
            Dim ArrVar As Core_Base.VariablesInfo = GetVariable(Arr, SE)
            If Not IsNothing(ArrVar) Then
                If Not IsNothing(ArrVar.Value) Then
                    ' A variable that holds a non-array value is left as it is, and no error is
                    ' raised.
                    If TypeOf (ArrVar.Value) Is Array Then
                        ' An array with fewer than three slots is replaced by a new three-element
                        ' Object array; for example, an array with upper bound 1 is dropped and
                        ' rebuilt with indexes 0 to 2.
                        If UBound(CType(ArrVar.Value, Array)) < 2 Then
                            ArrVar.Value = New Object(2) {}
                        End If
                        ' Slot order is surname, first name, then third name, matching SecondName,
                        ' Name and ThirdName on the user.
                        ArrVar.Value(0) = Usr.PersonalInfo.SecondName
                        ArrVar.Value(1) = Usr.PersonalInfo.Name
                        ArrVar.Value(2) = Usr.PersonalInfo.ThirdName
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors while filling the array are logged and swallowed, so the caller still returns
            ' FIO2.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' An optional Params(1) names a script array variable that is filled with the name parts
    ''' before the full name is returned in quotes.
    ''' </summary>
    Friend Function API_GetClientFIO(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        If Params.Length > 1 Then ReturnFIOtoArray(Params(1).Trim(" "c).Trim(""""c), User, SE)
                        Return """" & User.PersonalInfo.FIO2 & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        If Params.Length > 1 Then ReturnFIOtoArray(Params(1).Trim(" "c).Trim(""""c), User, SE)
                        Return """" & User.PersonalInfo.FIO2 & """"
                    End If

                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Returns the contract with the user's billing prefix in front of it; API_GetClientContract2
    ''' returns the stored value without that prefix.
    ''' </summary>
    Friend Function API_GetClientContract(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.MyContractPreffix & User.PersonalInfo.Contract & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.MyContractPreffix & User.PersonalInfo.Contract & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Params(0) is the client and Params(1) the new contract number; a successful change is
    ''' logged, queued as an Edited trigger and followed by a parameter refresh.
    ''' </summary>
    Friend Function API_SetClientContract(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    Dim U As User
                    ' The edit goes ahead only when FindUSRIndexFromContract finds no user for the
                    ' new contract; otherwise the call returns False and nothing is changed.
                    U = FindUSRIndexFromContract(Params(1).Trim(" "c).Trim(""""c))
                    If IsNothing(U) Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                        User.PersonalInfo.Contract = Params(1).Trim(" "c).Trim(""""c)
                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                        RefreshWorkparams(User.Billing.Tarif, User.Billing.Group)
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads the _Contract field directly and adds no prefix, unlike API_GetClientContract.
    ''' </summary>
    Friend Function API_GetClientContract2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Return """" & User.PersonalInfo._Contract & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Return """" & User.PersonalInfo._Contract & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Sets the billing priority from Params(1); the log entry is written before the conversion,
    ''' and there is no Try here, so text that CInt cannot convert throws to the caller after the
    ''' log entry exists.
    ''' </summary>
    Friend Function API_SetClientPriority(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                    ' CInt rounds fractional text to the nearest even integer, so "2.5" stores 2
                    ' and "3.5" stores 4.
                    User.Billing.Priority = CInt(Params(1).Trim(" "c).Trim(""""c))
                    MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the priority number as quoted text, for example "5" with the quotes included.
    ''' </summary>
    Friend Function API_GetClientPriority(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.Priority & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.Priority & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Returns the burst time in quotes, using the removed-user lookup when called from a
    ''' remove-user trigger.
    ''' </summary>
    Friend Function API_GetClientBursTime(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.BurstTime & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.BurstTime & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Burst time follows the same pattern as the priority setter: log first, then CInt conversion
    ''' with no local error handling, then queue the Edited trigger.
    ''' </summary>
    Friend Function API_SetClientBursTime(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                    User.Billing.BurstTime = CInt(Params(1).Trim(" "c).Trim(""""c))
                    MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Takes no ScriptEngine, so there is no removed-user branch; a client that is already removed
    ''' is not found and the result is the empty quoted string.
    ''' </summary>
    Friend Function API_GetClientBursProz(ByVal Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    Return """" & User.Billing.BurstProz & """"
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Stores the burst percentage as an integer, with the same log-then-convert order as the other
    ''' numeric setters.
    ''' </summary>
    Friend Function API_SetClientBursProz(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                    User.Billing.BurstProz = CInt(Params(1).Trim(" "c).Trim(""""c))
                    MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Params(1) is stored as raw text with no date check, so any string can end up in Date1; the
    ''' getter then reports Date.MinValue for text that is not a date.
    ''' </summary>
    Friend Function API_SetClientDate1(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                    User.Autorize.Date1 = Params(1).Trim(" "c).Trim(""""c)
                    MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns Date1 through ReturnDate, falling back to Date.MinValue when the stored text is not
    ''' a valid date, the client is unknown or arguments are missing.
    ''' </summary>
    Friend Function API_GetClientDate1(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        If IsDate(User.Autorize.Date1) Then
                            Return ReturnDate(User.Autorize.Date1)
                        Else
                            Return ReturnDate(Date.MinValue)
                        End If
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        If IsDate(User.Autorize.Date1) Then
                            Return ReturnDate(User.Autorize.Date1)
                        Else
                            Return ReturnDate(Date.MinValue)
                        End If
                    End If
                End If
            End If
        End If
        Return ReturnDate(Date.MinValue)
    End Function
    ''' <summary>
    ''' Date2 is replaced only when Params(1) parses as a date, but the log entry, the Edited
    ''' trigger and the True result happen even when the date is rejected.
    ''' </summary>
    Friend Function API_SetClientDate2(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                    If IsDate(Params(1).Trim(" "c).Trim(""""c)) Then
                        User.Autorize.Date2 = Params(1).Trim(" "c).Trim(""""c)
                    End If
                    MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Date2 falls back to Date.MaxValue rather than MinValue, so a missing or invalid end date
    ''' reads as the farthest possible date.
    ''' </summary>
    Friend Function API_GetClientDate2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        If IsDate(User.Autorize.Date2) Then
                            Return ReturnDate(User.Autorize.Date2)
                        Else
                            Return ReturnDate(Date.MaxValue)
                        End If
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        If IsDate(User.Autorize.Date2) Then
                            Return ReturnDate(User.Autorize.Date2)
                        Else
                            Return ReturnDate(Date.MaxValue)
                        End If
                    End If
                End If
            End If
        End If
        Return ReturnDate(Date.MaxValue)
    End Function
    ''' <summary>
    ''' Returns the date the client was stopped, or Date.MaxValue when the client is currently on,
    ''' the stop date is too old to be real, or the client is not found.
    ''' </summary>
    Friend Function API_GetStopTime(ByVal Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim User As User
                User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(User) Then
                    ' The 9999-day window screens out unset dates: a StopedDate of Date.MinValue
                    ' is roughly 739,000 days ago and yields MaxValue, while a stop 30 days ago
                    ' with StatusON2 False returns that date.
                    If (Now - User.Billing.StopedDate).TotalDays < 9999 And Not User.Billing.StatusON2 Then
                        Return ReturnDate(User.Billing.StopedDate)
                    Else
                        Return ReturnDate(Date.MaxValue)
                    End If
                End If
            End If
        End If
        Return ReturnDate(Date.MaxValue)
    End Function
    ''' <summary>
    ''' Params(0) sets TopRx and Params(1) sets TopTx for every client listed from Params(2) onward;
    ''' at least three arguments are required.
    ''' </summary>
    Friend Function API_SetLimits(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 2 Then
                    Dim RetVal As Boolean
                    ' Clients that are not found are skipped, and the result is True if at least
                    ' one listed client was updated.
                    For C As Integer = 2 To Params.Length - 1
                        Dim User As User
                        User = FindUSRindex2(Params(C).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If Not IsNothing(User) Then
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                            Dim LimitUD As String = Params(0).Trim(" "c).Trim(""""c)
                            Dim LimitDW As String = Params(1).Trim(" "c).Trim(""""c)
                            ' The literal text "-1" means leave this limit unchanged; for example,
                            ' {"1024", "-1", "c1", "c2"} sets TopRx to 1024 on both clients and
                            ' keeps their TopTx.
                            If LimitUD <> "-1" Then
                                ' A value that CLng cannot convert throws into the Catch below,
                                ' after earlier clients in the loop have already been changed and
                                ' logged.
                                User.Billing.TopRx = CLng(LimitUD)
                            End If
                            If LimitDW <> "-1" Then
                                User.Billing.TopTx = CLng(LimitDW)
                            End If
                            MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, True}))
                            RetVal = True
                        End If
                    Next
                    Return RetVal
                End If
            End If
        Catch ex As Exception
            ' Any exception returns False, even when some clients were already updated before it.
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Params(0) is the tariff name and Params(1) onward are clients; an empty name removes the
    ''' tariff, otherwise the named tariff is applied to each client that is not already on it.
    ''' </summary>
    Friend Function API_SetTarif(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                ' The trimmed tariff name is written back into Params(0), so the caller's array is
                ' modified.
                Params(0) = Params(0).Trim(" "c).Trim(""""c)
                ' Empty-name branch: each found client has its tariff cleared; no action log entry
                ' is written here, unlike the named-tariff branch.
                If Params(0).Length = 0 Then
                    For C As Integer = 1 To Params.Length - 1
                        Dim User As User
                        User = FindIndexCore.FindUSRindex2(Params(C).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If Not IsNothing(User) Then
                            ' Router traffic is reset only for clients that currently have a
                            ' tariff.
                            If User.Billing.Tarif.Name <> "" Then
                                ' MTikObjects and ConnectParams are read with the same index DTI,
                                ' so the two lists must stay aligned entry for entry.
                                For DTI As Integer = 0 To MyParams.MTikObjects.Count - 1
                                    If User.Billing.LinkedToTik(MyParams.MTikObjects(DTI).MTik.ConnectID, True) Then
                                        ' Each router the client is linked to gets
                                        ' SetUserMikrotikTraffic(-1, -1) with that router's
                                        ' connection GUID before the tariff changes.
                                        User.Billing.SetUserMikrotikTraffic(-1, -1, MyParams.ConnectParams(DTI).GUID)
                                    End If
                                Next
                            End If
                            ' ChangeTariffInitiator is set to 1 and the pre-edit trigger is fired
                            ' before SetTarif, so both see the user as it was before the change.
                            User.Billing.ChangeTariffInitiator = 1
                            PreClientEditedNetIdent_Trigger(User)
                            ' Parameters are refreshed only when SetTarif reports True.
                            If User.Billing.SetTarif("", False, False, False, False, False, False, False, False, True, False, False) Then
                                RefreshWorkparams(User.Billing.Tarif, User.Billing.Group)
                            End If
                            ' The trigger flags here end in False, unlike the True last flag used
                            ' by the plain field setters.
                            MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, False}))
                        End If
                    Next
                    ' This branch always returns True, even when none of the listed clients were
                    ' found.
                    Return True
                Else
                    ' Named-tariff branch: an unknown tariff returns False, and so does an
                    ' archived one, before any client is touched.
                    Dim Tarif As TarifInfo = FindIndexCore.FindTarifIndex(Params(0), False, Nothing)
                    If Not IsNothing(Tarif) Then
                        If Tarif.Archive Then
                            Return False
                        End If
                        Dim RetVal As Boolean
                        For C As Integer = 1 To Params.Length - 1
                            Dim User As User
                            User = FindIndexCore.FindUSRindex2(Params(C).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                            If Not IsNothing(User) Then
                                ' Clients already on the requested tariff are left alone but still
                                ' count as found, so the call can return True with nothing
                                ' changed.
                                If User.Billing.Tarif.Name <> Tarif.Name Then
                                    For DTI As Integer = 0 To MyParams.MTikObjects.Count - 1
                                        If User.Billing.LinkedToTik(MyParams.MTikObjects(DTI).MTik.ConnectID, True) Then
                                            User.Billing.SetUserMikrotikTraffic(-1, -1, MyParams.ConnectParams(DTI).GUID)
                                        End If
                                    Next
                                    ' When the tariff asks for it, all of the client's traffic is
                                    ' reset, credited to this script, before the new tariff is
                                    ' applied.
                                    If Tarif.ResetTrafficAfterSetTarif Then
                                        ResetUserTraffic(User, ResetTrafficInfo.AllTraffic, InitiatorType.Script, SE.GUID, False)
                                    End If
                                    User.Billing.ChangeTariffInitiator = 1
                                    PreClientEditedNetIdent_Trigger(User)
                                    If User.Billing.SetTarif(Tarif.Name, False, False, False, False, False, False, False, False, True, False, False) Then
                                        ' Here the ClientEdited log entry is written only when
                                        ' SetTarif succeeds, while the Edited trigger below is
                                        ' queued either way.
                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                                        RefreshWorkparams(User.Billing.Tarif, User.Billing.Group)
                                    End If
                                    MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, False}))
                                End If
                                RetVal = True
                            End If
                        Next
                        Return RetVal
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the current tariff name in quotes, and an empty name yields the empty quoted string.
    ''' </summary>
    Friend Function API_GetTarif(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.Tarif.Name & """"
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Return """" & User.Billing.Tarif.Name & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Returns the previous tariff name in quotes, or the empty quoted string when the user has no
    ''' previous tariff recorded.
    ''' </summary>
    Friend Function API_GetPrevTarif(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If Not SE.FromRemoveUserTrigger Then
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        Dim T As TarifInfo = User.Billing.PrevTarif
                        If Not IsNothing(T) Then Return """" & T.Name & """"
                        Return """"""
                    End If
                Else
                    Dim User As User
                    User = FindIndexCore.FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If Not IsNothing(User) Then
                        Dim T As TarifInfo = User.Billing.PrevTarif
                        If Not IsNothing(T) Then Return """" & User.Billing.PrevTarif.Name & """"
                        Return """"""
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Params(0) is the group name and Params(1) onward are clients; each found client is logged,
    ''' passed to the pre-edit trigger, then moved to the group.
    ''' </summary>
    Friend Function API_SetGroup(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim GroupName As String = Params(0).Trim(" "c).Trim(""""c)
                Dim RetVal As Boolean
                For C As Integer = 1 To Params.Length - 1
                    Dim User As User
                    User = FindIndexCore.FindUSRindex2(Params(C).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(User) Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                        PreClientEditedNetIdent_Trigger(User)
                        ' SetGroup runs even when the client is already in the group; the refresh
                        ' happens only when it returns True, while the Edited trigger is queued in
                        ' every case.
                        If User.Billing.SetGroup(GroupName, False, False, True) Then
                            RefreshWorkparams(User.Billing.Tarif, User.Billing.Group)
                        End If
                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, True, False}))
                        RetVal = True
                    End If
                Next
                ' True when at least one listed client was found; unknown clients are skipped
                ' without error.
                Return RetVal
            End If
        End If
        Return False
    End Function

End Module
End Namespace
