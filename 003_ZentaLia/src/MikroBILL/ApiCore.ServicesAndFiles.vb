' Script-callable helpers that give the script engine access to client, service and file data.
' Each takes the raw argument strings and strips surrounding spaces and double quotes. Clients are
' looked up with FindUSRindex2, or with FindRemovedUSRindex2 when the script runs from the
' remove-user trigger. The array helpers change script variables obtained through GetVariable on
' the calling ScriptEngine. The file helpers only read files under ConfPath\Scripts\Files.
' Exceptions are passed to ErrorToLog and the function falls back to a default such as "False", -1
' or ReturnDate(Date.MinValue).
Imports System.Data.SqlClient
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Text
Imports Renci.SshNet

Namespace ZentaLia
Partial Module ApiCore

    ''' <summary>
    ''' Disables the service named in Params(0) for each client named in Params(1) onward, logging
    ''' the script's GUID as the initiator. Clients that cannot be resolved are skipped without
    ''' error. For example ("Tv", "a", "zz") where only "a" exists makes one ProcessServiceDisable
    ''' call and returns True.
    ''' </summary>
    Friend Function API_DisableService(Params() As String, SE As ScriptEngine) As Boolean

        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                ' Spaces are trimmed before quotes, so ` "Tv" ` becomes Tv, but `" Tv"` keeps its
                ' inner space and becomes ` Tv`.
                Dim SInfo = FindServiceIndex(Params(0).Trim(" "c).Trim(""""c))
                If Not (IsNothing(SInfo)) Then
                    ' Starts False, so a call that gives only the service name, or names no
                    ' resolvable client, returns False.
                    Dim fl As Boolean
                    For i = 1 To Params.Length - 1
                        Dim uInfo = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If Not (IsNothing(uInfo)) Then
                            fl = True
                            ProcessServiceDisable(SInfo, uInfo, False, True, InitiatorType.Script, SE.GUID, False, False, False, False)
                        End If
                    Next
                    Return fl
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Needs both a service and a client, otherwise returns False. Checks whether any entry in the
    ''' client's current services list has a DstGUID equal to the service's GUID. The loop stops at
    ''' the first match, so the scan direction does not affect the result.
    ''' </summary>
    Friend Function API_IsServiceEnabled(Params() As String) As Boolean

        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim SInfo = FindServiceIndex(Params(0).Trim(" "c).Trim(""""c))
                Dim uInfo = FindUSRindex2(Params(1).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If Not IsNothing(uInfo) And Not IsNothing(SInfo) Then
                    For i = uInfo.Billing.CurServices.Count - 1 To 0 Step -1
                        If (uInfo.Billing.CurServices(i).DstGUID = SInfo.GUID) Then Return True
                    Next
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the client's Ind converted to String. Returns -1 (as "-1", without surrounding
    ''' quotes) when the client is unknown, the arguments are missing, or the lookup throws.
    ''' </summary>
    Friend Function API_GetClientIndex(Params() As String) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    Dim uInf = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(uInf) Then Return uInf.Ind
                    Return -1
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' During a remove-user trigger the client is no longer in the active list, so the lookup
    ''' switches to the removed-client list. In both cases the date is formatted through ReturnDate.
    ''' </summary>
    Friend Function API_GetClientLastActivity(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim uInf = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If Not IsNothing(uInf) Then Return ReturnDate(uInf.ActiveState.LastActiveTime)
                    Else
                        Dim uInf = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                        If Not IsNothing(uInf) Then Return ReturnDate(uInf.ActiveState.LastActiveTime)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function
    ''' <summary>
    ''' Uses the same active/removed lookup switch as the last-activity helper. Returns the time of
    ''' the client's last cash addition, formatted by ReturnDate.
    ''' </summary>
    Friend Function API_GetLastPayDate(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim uInf = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If Not IsNothing(uInf) Then Return ReturnDate(uInf.Billing.LastCashAdd)
                    Else
                        Dim uInf = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                        If Not IsNothing(uInf) Then Return ReturnDate(uInf.Billing.LastCashAdd)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function

    ''' <summary>
    ''' Appends Params(1) to the array variable named in Params(0). ReDim Preserve to the old Length
    ''' adds exactly one slot: a 3-element array (0..2) becomes 4 elements and index 3 receives the
    ''' value. A variable whose Value is Nothing is not extended. The result is the quoted text
    ''' "True" or "False".
    ''' </summary>
    Friend Function API_PUSH(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 1 Then

                    Dim vInfo = GetVariable(Params(0).Trim(" "c), SE)
                    If Not IsNothing(vInfo) Then
                        If Not IsNothing(vInfo.Value) Then
                            ReDim Preserve vInfo.Value(vInfo.Value.Length)
                            vInfo.Value(vInfo.Value.Length - 1) = ""
                            vInfo.Value(vInfo.Value.Length - 1) = Params(1).Trim(" "c).Trim(""""c)
                            Return """" & True & """"
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return """" & False & """"
    End Function


    ''' <summary>
    ''' Compares each element of the variable's array, with spaces and quotes trimmed, against the
    ''' trimmed Params(1). The match is exact and case-sensitive. Returns the quoted "True" on the
    ''' first hit and the quoted "False" otherwise.
    ''' </summary>
    Friend Function API_ArraySearch(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    Params(1) = Params(1).Trim(" "c).Trim(""""c)
                    Dim va = GetVariable(Params(0).Trim(" "c), SE)
                    If Not IsNothing(va) Then
                        If Not IsNothing(va.Value) Then
                            For Each tmpstr In va.Value
                                If tmpstr.Trim(" ").Trim(""""c) = Params(1) Then Return """" & True & """"
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return """" & False & """"
    End Function


    ''' <summary>
    ''' CreationDate is returned as it is, converted by the String return type. Only the not-found
    ''' fallback goes through ReturnDate.
    ''' </summary>
    Friend Function API_GetClientCreationDate(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim uInf = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If Not IsNothing(uInf) Then Return uInf.Billing.CreationDate
                    Else
                        Dim uInf = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                        If Not IsNothing(uInf) Then Return uInf.Billing.CreationDate
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function
    ''' <summary>
    ''' Has no As clause, so the result is an Object holding ReturnDate's output. The active/removed
    ''' lookup switch works as in the other getters.
    ''' </summary>
    Friend Function API_GetClientBirthday(Params() As String, SE As ScriptEngine)
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    If Not SE.FromRemoveUserTrigger Then
                        Dim uInf = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                        If Not IsNothing(uInf) Then Return ReturnDate(uInf.PersonalInfo.BornDate)
                    Else
                        Dim uInf = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                        If Not IsNothing(uInf) Then Return ReturnDate(uInf.PersonalInfo.BornDate)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ReturnDate(Date.MinValue)
    End Function

    ''' <summary>
    ''' The ClientEdited action is logged before the date is parsed. If CDate cannot parse Params(1)
    ''' under the current culture, the log entry already exists, no Edited trigger is queued, and
    ''' False is returned. On success an Edited TriggerActionInfo is queued in
    ''' MyParams.TriggerActions.
    ''' </summary>
    Friend Function API_SetClientBirthday(Params() As String, SE As ScriptEngine) As Boolean
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 1 Then
                    Dim ui = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If Not IsNothing(ui) Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, ui.Autorize.ShortGUID, 0, ui.Autorize.Client, "", "")
                        ui.PersonalInfo.BornDate = CDate(Params(1).Trim(" "c).Trim(""""c))
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(ui, Settings.TriggerAction.Edited, False, True, True, True))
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
    ''' Counts the lines of a file under Scripts\Files, decoded with the system default encoding.
    ''' Returns the count in quotes, or unquoted -1 when the file is missing or there are no
    ''' arguments.
    ''' </summary>
    Friend Function API_FileLinesCount(Params As String()) As String
        Try
            If Params.Length < 1 Then Return -1

            GetVal(Params(0))
            ' Repeats until no ".." is left, so runs of any length collapse to one dot. For
            ' example "a....b" becomes "a..b" and then "a.b".
            Do While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            Loop


            Dim Filename = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))

            If IO.File.Exists(Filename) Then
                Return """" & IO.File.ReadAllLines(Filename, System.Text.Encoding.Default).Length & """"
            Else
                Return -1
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Arguments are file name, zero-based line index and optional encoding. A 3-line file with
    ''' index 3 fails the Length &gt; index test and returns an unquoted empty string. A missing
    ''' file or non-numeric index returns two quote characters instead.
    ''' </summary>
    Friend Function API_ReadFileLine(Params As String()) As String
        Try
            If Params.Length < 2 Then Return ""

            GetVal(Params(0))
            GetVal(Params(1))
            ' Colons become dots before the ".." collapse, so "C:x" turns into "C.x".
            Params(0) = Params(0).Replace(":", ".")
            Do While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            Loop
            ' Makes Params(2) exist even when only two arguments were given, so the encoding
            ' argument can be read without an index error.
            ReDim Preserve Params(3)
            If IsNothing(Params(2)) Then
                Params(2) = ""
            Else
                Params(2) = Params(2).Trim(" "c).Trim(""""c)
            End If

            ' Defaults to UTF-8 without BOM. A numeric third argument is used as a code page
            ' number and any other text as an encoding name. An unknown encoding is swallowed and
            ' the default is kept.
            Dim CPage As System.Text.Encoding = New System.Text.UTF8Encoding(False)

            Try
                If Params(2).Length > 0 Then
                    If IsNumeric(Params(2)) Then
                        CPage = Encoding.GetEncoding(CInt(Params(2)))
                    Else
                        CPage = Encoding.GetEncoding(Params(2))
                    End If
                End If
            Catch ex As Exception

            End Try


            Dim Filename = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))

            If IO.File.Exists(Filename) Then
                If Not IsNumeric(Params(1)) Then Return """"""
                Dim ReadedStrings As String() = IO.File.ReadAllLines(Filename, CPage)
                If IsNothing(ReadedStrings) Then Return """"""
                If ReadedStrings.Length > Params(1) Then
                    Return """" & ReadedStrings(Params(1)) & """"
                Else
                    Return ""
                End If
            Else
                Return """"""
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return """"""
    End Function

    ''' <summary>
    ''' Loads every line of a Scripts\Files file into the script variable named by Params(1),
    ''' replacing its whole array. Applies the same path cleanup and optional encoding argument as
    ''' API_ReadFileLine.
    ''' </summary>
    Friend Function API_ReadFileToArray(Params As String(), SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            GetVal(Params(1))

            Params(0) = Params(0).Replace(":", ".")
            Do While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            Loop
            ReDim Preserve Params(3)

            If IsNothing(Params(2)) Then
                Params(2) = ""
            Else
                Params(2) = Params(2).Trim(" "c).Trim(""""c)
            End If

            Dim CPage As System.Text.Encoding = New System.Text.UTF8Encoding(False)

            Try
                If Params(2).Length > 0 Then
                    If IsNumeric(Params(2)) Then
                        CPage = Encoding.GetEncoding(CInt(Params(2)))
                    Else
                        CPage = Encoding.GetEncoding(Params(2))
                    End If
                End If

            Catch ex As Exception

            End Try

            Dim Filename = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))

            If IO.File.Exists(Filename) Then
                Dim vInfo = GetVariable(Params(1).Trim(" "c), SE)
                If Not IsNothing(vInfo) Then
                    If Not IsNothing(vInfo.Value) Then
                        ' Only a variable that already holds an array is overwritten. A scalar or
                        ' empty variable is left untouched and the function returns False.
                        If TypeOf (vInfo.Value) Is Array Then
                            Dim ReadedStrings As String() = IO.File.ReadAllLines(Filename, CPage)
                            vInfo.Value = ReadedStrings
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Overwrites an existing array variable with eleven client fields in a fixed order. Index 0 is
    ''' the client, 1 and 2 are the IP and MAC of the first IP_MAC entry, 3 and 4 are login and
    ''' pass, 5 is the address, 6 and 7 are born date and born-in, 8 is FIO2, 9 is the mobile number
    ''' and 10 is the mail.
    ''' </summary>
    Friend Function API_GetClientAttributes(Params() As String, SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            GetVal(Params(1))
            ' Only the client argument has colons turned into dots before the lookup; the variable
            ' name is used as given.
            Params(0) = Params(0).Replace(":", ".")
            Dim uInfo = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
            If Not IsNothing(uInfo) Then
                Dim vInfo = GetVariable(Params(1).Trim(" "c), SE)
                If Not IsNothing(vInfo) Then
                    If Not IsNothing(vInfo.Value) Then
                        If TypeOf (vInfo.Value) Is Array Then
                            vInfo.Value = New Object() {uInfo.Autorize.Client,
                                uInfo.Autorize.IP_MAC(0).IP,
                                uInfo.Autorize.IP_MAC(0).MAC,
                                uInfo.Autorize.Login,
                                uInfo.Autorize.Pass,
                                uInfo.PersonalInfo.Address,
                                uInfo.PersonalInfo.BornDate,
                                uInfo.PersonalInfo.BornIn,
                                uInfo.PersonalInfo.FIO2,
                                uInfo.PersonalInfo.MobileTel,
                                uInfo.PersonalInfo.Mail}
                            Return True
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

End Module

End Namespace
