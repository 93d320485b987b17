' Script-callable API functions that take raw string arguments from a ScriptEngine, strip
' surrounding spaces and double quotes, and resolve them to a service, a client record or a script
' variable. They then either act on that object or return a value formatted for the script. Client
' lookups go through FindUSRindex2, or through FindRemovedUSRindex2 when the engine is running
' from a remove-user trigger, so such scripts can still read a removed client's data. File
' functions build paths under ConfPath\Scripts\Files and read whole files into lines. Most
' functions log exceptions through ErrorToLog and return a neutral fallback such as False, -1, an
' empty quoted string or the formatted Date.MinValue.
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings

Namespace ZentaLia
Partial Module ApiCore
    ''' <summary>
    ''' Params(0) names the service and every later entry names a client; each client that resolves
    ''' is enabled through ProcessServiceEnable as a script-initiated action tagged with the engine
    ''' GUID. Returns True once at least one client matched. If the service resolves but no client
    ''' does, Exit Function returns the still-unset function value, which is False. For example,
    ''' {"Svc", "a", "missing"} enables Svc for a only and returns True.
    ''' </summary>
    Friend Function API_EnableService(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim SrvInd As CustomServiceInfo = FindServiceIndex(Params(0).Trim(" ").Trim(""""c))
                If Not IsNothing(SrvInd) Then
                    For i = 1 To Params.Length - 1
                        Dim UserInd = FindUSRindex2(Params(i).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then
                            API_EnableService = True
                            ProcessServiceEnable(SrvInd, UserInd, False, True, InitiatorType.Script, SE.GUID)
                        End If
                    Next
                    Exit Function
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Mirror of API_EnableService that calls ProcessServiceDisable instead, with the same argument
    ''' layout and the same result: True only when at least one client matched.
    ''' </summary>
    Friend Function API_DisableService(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim SrvInd As CustomServiceInfo = FindServiceIndex(Params(0).Trim(" ").Trim(""""c))
                If Not IsNothing(SrvInd) Then
                    For i = 1 To Params.Length - 1
                        Dim UserInd = FindUSRindex2(Params(i).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then
                            API_DisableService = True
                            ProcessServiceDisable(SrvInd, UserInd, False, True, InitiatorType.Script, SE.GUID)
                        End If
                    Next
                    Exit Function
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Needs both a service and a client. The client's current service list is scanned from the
    ''' end, and True is returned on the first entry whose DstGUID equals the service GUID. Fewer
    ''' than two arguments or an unresolved name gives False.
    ''' </summary>
    Friend Function API_IsServiceEnabled(Params() As String) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim SrvInd As CustomServiceInfo = FindServiceIndex(Params(0).Trim(" ").Trim(""""c))
                Dim UserInd = FindUSRindex2(Params(1).Trim(" ").Trim(""""c))
                If Not IsNothing(UserInd) And Not IsNothing(SrvInd) Then
                    For i = UserInd.Billing.CurServices.Count - 1 To 0 Step -1
                        If UserInd.Billing.CurServices(i).DstGUID = SrvInd.GUID Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the client's Ind value. The Integer fallback -1 is converted to the string "-1", so
    ''' a script sees "-1" when the client is not found or the lookup throws.
    ''' </summary>
    Friend Function API_GetClientIndex(Params() As String) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    Dim UserInd = FindUSRindex2(Params(0).Trim(" ").Trim(""""c))
                    If Not IsNothing(UserInd) Then Return UserInd.Ind
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' When the engine runs from a remove-user trigger, the client is looked up among removed
    ''' clients instead, so the trigger script can still read the date. The date is formatted by
    ''' ReturnDate; an unknown client yields the ReturnDate form of Date.MinValue.
    ''' </summary>
    Friend Function API_GetClientLastActivity(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim UserInd = FindUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return ReturnDate(UserInd.ActiveState.LastActiveTime)
                    Else
                        Dim UserInd = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return ReturnDate(UserInd.ActiveState.LastActiveTime)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function

    ''' <summary>
    ''' Uses the same live-or-removed lookup as API_GetClientLastActivity and returns
    ''' Billing.LastCashAdd formatted by ReturnDate.
    ''' </summary>
    Friend Function API_GetLastPayDate(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim UserInd = FindUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return ReturnDate(UserInd.Billing.LastCashAdd)
                    Else
                        Dim UserInd = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return ReturnDate(UserInd.Billing.LastCashAdd)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function

    ''' <summary>
    ''' Appends Params(1), stripped of spaces and quotes, to the array held by the script variable
    ''' named in Params(0). The variable must exist and already hold a non-null array; otherwise the
    ''' quoted text False is returned. Results are the quoted texts True or False, not Boolean
    ''' values.
    ''' </summary>
    Friend Function API_PUSH(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 1 Then
                    Dim Ind As VariablesInfo = GetVariable(Params(0).Trim(" "), SE)
                    If Not IsNothing(Ind) Then
                        ' ReDim Preserve with the current Length as the new upper bound grows the
                        ' array by one: a two-element array becomes three elements, and the new
                        ' value lands at index 2.
                        If Not IsNothing(Ind.Value) Then ReDim Preserve Ind.Value(Ind.Value.Length) : Ind.Value(Ind.Value.Length - 1) = "" : Ind.Value(Ind.Value.Length - 1) = Params(1).Trim(" ").Trim(""""c) : Return """" & True & """"
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return """" & False & """"
    End Function

    ''' <summary>
    ''' Returns quoted True if any element of the named array variable, trimmed of spaces and
    ''' quotes, equals Params(1) trimmed the same way. The comparison is the default case-sensitive
    ''' string equality.
    ''' </summary>
    Friend Function API_ArraySearch(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    ' Params(1) is normalised once, up front, so every element is compared against
                    ' the same cleaned text.
                    Params(1) = Params(1).Trim(" ").Trim(""""c)
                    Dim Ind As VariablesInfo = GetVariable(Params(0).Trim(" "), SE)
                    If Not IsNothing(Ind) Then
                        If Not IsNothing(Ind.Value) Then
                            For Each Line In Ind.Value
                                If Line.Trim(" ").Trim(""""c) = Params(1) Then Return """" & True & """"
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return """" & False & """"
    End Function

    ''' <summary>
    ''' Returns Billing.CreationDate as it is, without passing it through ReturnDate. The not-found
    ''' fallback still uses the ReturnDate form of Date.MinValue.
    ''' </summary>
    Friend Function API_GetClientCreationDate(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim UserInd = FindUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return UserInd.Billing.CreationDate
                    Else
                        Dim UserInd = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return UserInd.Billing.CreationDate
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object. It holds the ReturnDate form of
    ''' PersonalInfo.BornDate, looked up among live or removed clients like the other getters.
    ''' </summary>
    Friend Function API_GetClientBirthday(Params() As String, SE As ScriptEngine)
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim UserInd = FindUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return ReturnDate(UserInd.PersonalInfo.BornDate)
                    Else
                        Dim UserInd = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(""""c))
                        If Not IsNothing(UserInd) Then Return ReturnDate(UserInd.PersonalInfo.BornDate)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function

    ''' <summary>
    ''' Requires a client name and a date text. The edit is written to the action log before
    ''' BornDate changes. An Edited trigger action is then queued on MyParams.TriggerActions, so
    ''' trigger handling sees the updated client. The text is assigned to BornDate directly; text
    ''' that does not convert throws, is logged, and gives False.
    ''' </summary>
    Friend Function API_SetClientBirthday(Params() As String, SE As ScriptEngine) As Boolean
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 1 Then
                    Dim UserInd = FindUSRindex2(Params(0).Trim(" ").Trim(""""c))
                    If Not IsNothing(UserInd) Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, UserInd.Autorize.ShortGUID, 0, UserInd.Autorize.Client)
                        UserInd.PersonalInfo.BornDate = Params(1).Trim(" ").Trim(""""c)
                        MyParams.TriggerActions.Add(New TriggerActionInfo(UserInd, TriggerAction.Edited, {False, True, True, True}))
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Counts the lines of a file under ConfPath\Scripts\Files using the system default encoding
    ''' and returns the count in quotes. It returns -1 (as the string "-1") when no argument is
    ''' given or the file does not exist.
    ''' </summary>
    Friend Function API_FileLinesCount(Params() As String) As String
        Try
            If Params.Length < 1 Then Return -1
            Params(0) = Params(0).Trim(""""c)
            ' Repeated replacement collapses any run of dots into a single dot, for example
            ' "a...b" becomes "a.b". After this loop the name contains no ".." sequence when it is
            ' joined to the base folder.
            While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            End While
            Dim File As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))
            If IO.File.Exists(File) Then
                Return """" & IO.File.ReadAllLines(File, System.Text.Encoding.Default).Length & """"
            Else
                Return -1
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Arguments are the file name, a zero-based line index and an optional encoding; colons in the
    ''' name become dots before the dot collapsing. Returns the requested line wrapped in quotes. An
    ''' index at or past the end gives an unquoted empty string, while a missing file or a
    ''' non-numeric index gives a quoted empty string. With a three-line file, index "2" returns the
    ''' third line and "3" returns empty.
    ''' </summary>
    Friend Function API_ReadFileLine(Params() As String) As String
        Try
            If Params.Length < 2 Then Return ""
            Params(0) = Params(0).Trim(""""c).Replace(":"c, "."c)
            Params(1) = Params(1).Trim(""""c)
            While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            End While
            ' Grows Params to four entries so Params(2) can be read even when the caller passed
            ' only two arguments. New entries are Nothing and become an empty string below.
            ReDim Preserve Params(3)
            If IsNothing(Params(2)) Then
                Params(2) = ""
            Else
                Params(2) = Params(2).Trim(" "c).Trim(""""c)
            End If
            ' UTF-8 without a byte order mark is the default. A numeric third argument is taken as
            ' a code page and any other text as an encoding name. If GetEncoding throws, the
            ' exception is swallowed and the default stays in effect.
            Dim Encodt As System.Text.Encoding = New System.Text.UTF8Encoding(False)
            Try
                If Params(2).Length > 0 Then
                    If IsNumeric(Params(2)) Then
                        Encodt = System.Text.Encoding.GetEncoding(CInt(Params(2)))
                    Else
                        Encodt = System.Text.Encoding.GetEncoding(Params(2))
                    End If
                End If
            Catch exx As Exception

            End Try
            Dim File As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))
            If IO.File.Exists(File) Then
                If Not IsNumeric(Params(1)) Then Return """"""
                Dim Res As String() = IO.File.ReadAllLines(File, Encodt)
                If IsNothing(Res) Then Return """"""
                ' Res.Length is compared with the index text, which VB converts to a number for
                ' the comparison.
                Return If(Res.Length > Params(1), """" & Res(CInt(Params(1))) & """", "")
            Else
                Return """"""
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return """"""
    End Function

    ''' <summary>
    ''' Reads the file into the script variable named by Params(1), replacing its whole value with
    ''' the file's lines. Uses the same name cleaning and encoding choice as API_ReadFileLine.
    ''' Returns False if the file is missing, or if the variable is absent, null or not already an
    ''' array.
    ''' </summary>
    Friend Function API_ReadFileToArray(Params() As String, SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            Params(0) = Params(0).Trim(""""c).Replace(":"c, "."c)
            Params(1) = Params(1).Trim(""""c)
            While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            End While
            ReDim Preserve Params(3)
            If IsNothing(Params(2)) Then
                Params(2) = ""
            Else
                Params(2) = Params(2).Trim(" "c).Trim(""""c)
            End If
            Dim Encodt As System.Text.Encoding = New System.Text.UTF8Encoding(False)
            Try
                If Params(2).Length > 0 Then
                    If IsNumeric(Params(2)) Then
                        Encodt = System.Text.Encoding.GetEncoding(CInt(Params(2)))
                    Else
                        Encodt = System.Text.Encoding.GetEncoding(Params(2))
                    End If
                End If
            Catch exx As Exception

            End Try
            Dim File As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))
            If IO.File.Exists(File) Then
                Dim Ind As VariablesInfo = GetVariable(Params(1).Trim(" "), SE)
                If Not IsNothing(Ind) Then
                    If Not IsNothing(Ind.Value) Then
                        If TypeOf (Ind.Value) Is Array Then
                            Dim Res As String() = IO.File.ReadAllLines(File, Encodt)
                            Ind.Value = Res
                            Return True
                        End If
                    End If
                End If
                ' Reached when the file exists but the variable cannot take the lines; a missing
                ' file falls through to the final Return False instead.
                Return False
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Fills the array variable named by Params(1) with eleven client fields in a fixed order:
    ''' Client, IP and MAC of the first IP_MAC entry, Login, Pass, Address, BornDate, BornIn, FIO2,
    ''' MobileTel and Mail. As with the file readers, the variable must already hold an array, or
    ''' False is returned.
    ''' </summary>
    Friend Function API_GetClientAttributes(Params() As String, SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            ' Colons in the client name are turned into dots before the lookup, the same cleaning
            ' the file functions apply to file names.
            Params(0) = Params(0).Trim(""""c).Replace(":"c, "."c)
            Params(1) = Params(1).Trim(""""c)
            Dim UserInd = FindUSRindex2(Params(0).Trim(" ").Trim(""""c))
            If Not IsNothing(UserInd) Then
                Dim Ind As VariablesInfo = GetVariable(Params(1).Trim(" "), SE)
                If Not IsNothing(Ind) Then
                    If Not IsNothing(Ind.Value) Then
                        If TypeOf (Ind.Value) Is Array Then
                            Ind.Value = {UserInd.Autorize.Client, UserInd.Autorize.IP_MAC(0).IP, UserInd.Autorize.IP_MAC(0).MAC, UserInd.Autorize.Login, UserInd.Autorize.Pass, UserInd.PersonalInfo.Address,
                                        UserInd.PersonalInfo.BornDate, UserInd.PersonalInfo.BornIn, UserInd.PersonalInfo.FIO2, UserInd.PersonalInfo.MobileTel, UserInd.PersonalInfo.Mail}
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

End Module
End Namespace
