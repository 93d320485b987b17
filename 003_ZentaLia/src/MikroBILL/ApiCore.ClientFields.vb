' Script-callable functions that take string arguments from a ScriptEngine and read or change
' clients, tariffs, groups, files and outside web resources. Most arguments are cleaned by
' trimming spaces and then double quotes. Most string results come back wrapped in double quotes,
' so a result of two quote characters is an empty script string. Clients are found by login
' through FindUSRindex2, or through FindRemovedUSRindex2 when the engine runs from the
' user-removal trigger. The comment and information setters change a field, then write an action
' log entry tagged InitiatorType.Script with the engine's GUID and queue an Edited trigger on
' MyParams.TriggerActions.
Imports System.IO
Imports System.Text

Namespace ZentaLia
Partial Module ApiCore
    ''' <summary>
    ''' Resets the monthly traffic of every login listed in Params. Logins that match no client are
    ''' skipped silently. The result is True whenever at least one argument was given, even if
    ''' nothing matched.
    ''' </summary>
    Friend Function API_ResetMonthTraffic(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                For i As Integer = 0 To Params.Length - 1
                    ' Spaces are trimmed before quotes, so an argument of `" bob"` keeps its inner
                    ' space after the quotes go and is looked up as " bob".
                    Dim User1 As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        ResetUserTraffic(User1, ResetTrafficInfo.MonthTraffic, InitiatorType.Script, SE.GUID, False)
                        ' After the reset, the month window is restarted at the moment of the
                        ' call, so later monthly accounting counts from now and not from the old
                        ' period start.
                        User1.MonthTrafLimits.CurMonthStart = Now
                    End If
                Next
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same loop as the monthly reset, but only the day counter is reset and no period start is
    ''' moved.
    ''' </summary>
    Friend Function API_ResetDayTraffic(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                For i As Integer = 0 To Params.Length - 1
                    Dim User1 As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        ResetUserTraffic(User1, ResetTrafficInfo.DayTraffic, InitiatorType.Script, SE.GUID, False)
                    End If
                Next
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Clears the scheduled tariff change date of each listed client. Unknown logins are ignored,
    ''' and True is returned whenever at least one argument was given.
    ''' </summary>
    Friend Function API_ResetChangeTarifDate(ByVal Params() As String) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                For i As Integer = 0 To Params.Length - 1
                    Dim User1 As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        User1.Billing.NextTarifChangeDate = Nothing
                    End If
                Next
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Disconnects each listed client as a script-initiated action. There is no length check, so an
    ''' empty array loops zero times and still returns True, unlike the reset functions, which
    ''' return False.
    ''' </summary>
    Friend Function API_Disconnect(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            For i As Integer = 0 To Params.Length - 1
                Dim User1 As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    UserDisconnect(User1, InitiatorType.Script, SE.GUID)
                End If
            Next
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the numeric block reason code of the client in Params(0), quoted.
    ''' </summary>
    Friend Function API_GetBlockReason(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
            If IsNothing(User1) = False Then
                ' CInt turns the enum value into its number, so the script sees a digit string
                ' such as "3" and not the enum name.
                Dim bl As String = """" & CInt(User1.Billing.BlockReason) & """"
                Return bl
            End If
        End If
        ' "-2" stands for a client that was not found, which keeps it apart from any real block
        ' reason code.
        Return """-2"""
    End Function

    ''' <summary>
    ''' Counts whole days until the client's next subscription fee date, taken from BG_Fee for the
    ''' current tariff and fee time.
    ''' </summary>
    Friend Function API_GetDaysBeforeSubscriptionFee(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
            If IsNothing(User1) = False Then
                Dim NextTariffFeeDate As Date = BG_Fee.GetNextTariffFeeDateFromDate(User1, User1.Billing.Tarif, User1.Billing.FeeTime, False)
                ' Math.Ceiling rounds up any part of a day. 2.3 days left gives 3, and a date half
                ' a day in the past gives -0.5, which rounds up to 0.
                Dim subtract As Integer = Math.Ceiling((NextTariffFeeDate - Now).TotalDays)
                Return """" & subtract & """"
            End If
        End If
        ' A missing argument or unknown client gives "0", the same as a fee that falls due today.
        Return """0"""
    End Function

    ''' <summary>
    ''' Hashes the first argument through GenerateMD5_UTF8 and returns lowercase hex with no
    ''' surrounding quotes.
    ''' </summary>
    Friend Function API_MD5(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            Return GenerateMD5_UTF8(Params(0).Trim(" "c).Trim(""""c)).ToLower
        End If
        Return ""
    End Function

    Friend Function API_SHA1(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            Dim a5 As New System.Security.Cryptography.SHA1Managed
            ' The text is encoded as UTF-8 before hashing, so non-ASCII logins hash the same way
            ' as in the MD5 function. The hex is lowercased.
            Return GetHEHstringFromByteArray(a5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Params(0).Trim(" "c).Trim(""""c)))).ToLower
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Sends a web request described by up to five arguments: URL, numeric action code, request
    ''' body, the name of a script array variable holding extra parameters, and a numeric content
    ''' type. The response body is returned quoted. Any exception is logged and yields an empty
    ''' string.
    ''' </summary>
    Friend Function API_HTTPRequest(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        Try
            If IsNothing(Params) = False Then
                If Params.Length > 0 Then
                    ' Runs on the first three arguments, where given, before they are read below.
                    GetVal(Params(0))
                    If Params.Length > 1 Then GetVal(Params(1))
                    If Params.Length > 2 Then GetVal(Params(2))

                    Dim QueryStr As String = ""
                    ' The URL is used as given, after GetVal, without the space and quote trimming
                    ' applied to other arguments.
                    Dim URI As String = Params(0)
                    Dim POSTReq As String = ""
                    Dim ParamsArray() As String = {}
                    Dim act As WEB_Request_Action = WEB_Request_Action.rGET
                    Dim content As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.URLENCODE
                    If Params.Length > 1 Then
                        ' The action is taken only from a numeric argument and is otherwise left
                        ' at rGET. A quoted number is not numeric here because Params(1) is not
                        ' stripped of quotes.
                        If IsNumeric(Params(1)) Then
                            act = CInt(Params(1))
                        End If
                    End If
                    If Params.Length > 2 Then
                        POSTReq = Params(2).Trim(" "c)
                    End If
                    If Params.Length > 3 Then
                        ' Params(3) names a script variable and is not a literal value. Only an
                        ' array value is copied, element by element with quotes trimmed. Any other
                        ' value leaves ParamsArray empty.
                        Dim var As VariablesInfo = GetVariable(Params(3).Trim(" "c), SE)
                        If IsNothing(var) = False Then
                            If IsNothing(var.Value) = False Then
                                If TypeOf var.Value Is Array Then
                                    ReDim ParamsArray(UBound(var.Value))
                                    For a As Integer = 0 To UBound(var.Value)
                                        ParamsArray(a) = var.Value(a).trim(""""c)
                                    Next
                                End If
                            End If
                        End If
                    End If
                    If Params.Length > 4 Then
                        ' Unlike the action code, the content type has its quotes removed before
                        ' the numeric test, so both 2 and "2" are accepted. Anything else keeps
                        ' URLENCODE.
                        If IsNumeric(Params(4).Trim(""""c)) Then
                            content = CInt(Params(4).Trim(""""c))
                        End If
                    End If

                    ' The URL is registered through AddToGoodURL before the request is made.
                    AddToGoodURL(URI)
                    ' The request goes out with a fixed browser user-agent string, whatever the
                    ' script passed.
                    QueryStr = POSTWebRequest(URI, POSTReq, ParamsArray, act, content, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                    Return """" & QueryStr & """"
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Percent-encodes the first argument with Uri.EscapeDataString. For example, a b&amp;c becomes
    ''' a%20b%26c. Errors are logged and give an empty string.
    ''' </summary>
    Friend Function API_EscapeUriString(ByVal Params() As String) As String
        Try
            If IsNothing(Params) = False Then
                If Params.Length > 0 Then
                    GetVal(Params(0))
                    Return """" & Uri.EscapeDataString(Params(0)) & """"
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Looks up a tariff by its upper-cased name and reports how many clients it holds.
    ''' </summary>
    Friend Function API_GetCountClientsInTarif(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Params(0) = Params(0).Trim(" "c).Trim(""""c).ToUpper
                Dim tInfo As Settings.TarifInfo = FindTarifIndex(Params(0), False, Nothing)
                Dim count As Integer = 0
                If IsNothing(tInfo) = False Then
                    count = tInfo.UsersFromTarif.Count
                End If
                ' The Integer is converted to a string with no quotes, so a found or unknown
                ' tariff gives a bare number such as 5 or 0, while a missing argument gives the
                ' quoted "0".
                Return count
            End If
        End If
        Return """0"""
    End Function

    ''' <summary>
    ''' Works like the tariff count but for groups, with the same split between a bare count and a
    ''' quoted "0" when no argument is given.
    ''' </summary>
    Friend Function API_GetCountClientsInGroup(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Params(0) = Params(0).Trim(" "c).Trim(""""c).ToUpper
                Dim gInfo As Settings.GroupInfo = FindGroupIndex(Params(0))
                Dim count As Integer = 0
                If IsNothing(gInfo) = False Then
                    count = gInfo.UsersFromGroup.Count
                End If
                Return count
            End If
        End If
        Return """0"""
    End Function

    ''' <summary>
    ''' Returns the total client count as a bare number string, or "-1" if reading the count throws.
    ''' </summary>
    Friend Function API_GetCountClients() As String
        Try
            ' The lock on UsersArray keeps the count from being read while another thread that
            ' takes the same lock is changing the list.
            SyncLock UsersArray
                Return UsersArray.Count
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Deletes the named file and reports whether File.Delete finished without an exception. Every
    ''' error is swallowed and gives False.
    ''' </summary>
    Friend Function API_KillFile(ByVal Params() As String) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Try
                    File.Delete(Params(0).Trim(" "c).Trim(""""c).Replace(":", "."))
                    Return True
                Catch ex As Exception
                End Try
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes Params(1) as the whole content of a file, replacing what was there. Params(2) may
    ''' choose the encoding by code page number or by name.
    ''' </summary>
    Friend Function API_WriteToFile(ByVal Params() As String) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                ' Colons are replaced with periods here too, which turns a drive-letter path into
                ' a relative one.
                Dim FilePath As String = Params(0).Trim(" "c).Trim(""""c).Replace(":", ".")
                Dim Pars As Integer = GetNumOf(FilePath, PathDelemiter, 0, Nothing)
                ' When GetNumOf reports zero PathDelemiter occurrences in the name, the name is
                ' placed under ConfPath\Scripts\Files through PreparePath. For example, report.txt
                ' is stored in that folder.
                If Pars = 0 Then
                    FilePath = PreparePath(ConfPath & "\Scripts\Files\" & FilePath)
                End If
                Try
                    ' Resizing to four slots lets Params(2) be read safely when the encoding
                    ' argument was left out. It replaces only this method's array reference and
                    ' leaves the caller's array alone. A missing text argument is still Nothing,
                    ' so its Trim throws and the outer Catch returns False.
                    ReDim Preserve Params(3)
                    If IsNothing(Params(2)) Then
                        Params(2) = ""
                    Else
                        Params(2) = Params(2).Trim(" "c).Trim(""""c)
                    End If
                    ' UTF-8 without a byte order mark is the default. A numeric Params(2) such as
                    ' 1251 is used as a code page, and any other text as an encoding name.
                    Dim FileEncoding As Encoding = New System.Text.UTF8Encoding(False)
                    Try
                        If Params(2).Length > 0 Then
                            If IsNumeric(Params(2)) Then
                                FileEncoding = System.Text.Encoding.GetEncoding(CInt(Params(2)))
                            Else
                                FileEncoding = System.Text.Encoding.GetEncoding(Params(2))
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                    ' Only quotes are trimmed from the content, so its leading and trailing spaces
                    ' are kept.
                    File.WriteAllText(FilePath, Params(1).Trim(""""c), FileEncoding)
                    Return True
                Catch ex As Exception
                End Try
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the cleaned first argument to the program log and returns True whenever an argument
    ''' was given.
    ''' </summary>
    Friend Function API_WriteToLog(ByVal Params() As String) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                WriteToLog(Params(0).Trim(" "c).Trim(""""c), False)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Finds a client by contract and returns its login quoted, or an empty quoted string if none
    ''' matches.
    ''' </summary>
    Friend Function API_GetClientFromContract(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim User1 As User = FindUSRIndexFromContract(Params(0).Trim(" "c).Trim(""""c))
                If IsNothing(User1) = False Then
                    Return """" & User1.Autorize.Login & """"
                End If
            End If
        End If
        Return """"""
    End Function

    Friend Function API_GetClientFromIP(ByVal Params() As String) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim User1 As User
                ' ConvertIPtoINT turns the address into an Integer. A zero result, which Nothing
                ' equals for Integer, sends the raw text to the older string-based lookup instead.
                Dim IP As Integer = ConvertIPtoINT(Params(0).Trim(" "c).Trim(""""c))
                If IP <> Nothing Then
                    User1 = FindUserFromIP2(IP, 0, Nothing, False, -1, Nothing, False, -1, False)
                Else
                    User1 = FindUserFromIP_old(Params(0).Trim(" "c).Trim(""""c), 0, Nothing, Nothing, -1, True)
                End If
                If IsNothing(User1) = False Then
                    Return """" & User1.Autorize.Login & """"
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Returns the value of a named custom field for a client, quoted. An array-valued field gives
    ''' an empty quoted string, and so does an unknown client or field. Two arguments are required.
    ''' </summary>
    Friend Function API_GetClientField(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                ' While the engine runs from the user-removal trigger, the client is searched
                ' among removed users, so removal scripts can still read its data.
                If SE.FromRemoveUserTrigger = False Then
                    Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        Dim FnV As User.PersonalInfo2.FieldsAndValues = FindFieldInUser(User1, Params(1).Trim(" "c).Trim(""""c))
                        If IsNothing(FnV) = False Then
                            If IsArray(FnV.FieldValue) = False Then
                                Return """" & FnV.FieldValue & """"
                            Else
                                Return """"""
                            End If
                        End If
                    End If
                Else
                    Dim User1 As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(User1) = False Then
                        Dim FnV As User.PersonalInfo2.FieldsAndValues = FindFieldInUser(User1, Params(1).Trim(" "c).Trim(""""c))
                        If IsNothing(FnV) = False Then
                            If IsArray(FnV.FieldValue) = False Then
                                Return """" & FnV.FieldValue & """"
                            Else
                                Return """"""
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return """"""
    End Function

    ''' <summary>
    ''' Sets a custom field value for a client, looking up the field definition by name through
    ''' FindFields2.
    ''' </summary>
    Friend Function API_SetClientField(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 2 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    Dim Fld As Settings.Fields = FindFields2(Params(1).Trim(" "c).Trim(""""c))
                    If IsNothing(Fld) = False Then
                        ' The pre-edit trigger runs before the value changes, so it can see the
                        ' client's state before the edit.
                        preClientEditedNetIdent_Trigger(User1)
                        AddFieldValue(User1, Fld.GUID, Params(2).Trim(" "c).Trim(""""c))
                        ' The Edited trigger is queued on every successful set, without comparing
                        ' to the old value. Its last flag is False, while the comment setters pass
                        ' True.
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(User1, Settings.TriggerAction.Edited, New Object() {False, True, True, False}))
                    End If
                    ' True is returned once the client is found, even when the field name matched
                    ' nothing and nothing was changed.
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the first comment of a live client, or of a removed one during the removal trigger,
    ''' quoted. A missing argument or client gives an empty quoted string.
    ''' </summary>
    Friend Function API_GetClientComment(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments & """"
                    End If
                Else
                    Dim User1 As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Replaces the first comment and returns True once the client is found, even if the text did
    ''' not change.
    ''' </summary>
    Friend Function API_SetClientComment(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    ' The comparison is made before the assignment, so the log entry and the
                    ' Edited trigger happen only when the text really changes. Setting the same
                    ' text again is silent.
                    Dim DeviationFromIt As Boolean = User1.PersonalInfo.Comments <> Params(1).Trim(" "c).Trim(""""c)
                    User1.PersonalInfo.Comments = Params(1).Trim(" "c).Trim(""""c)
                    If DeviationFromIt = True Then
                        ' The number after ShortGUID tells which comment slot changed: 0 here,
                        ' then 1, 2 and 3 in the three setters that follow.
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, User1.Autorize.ShortGUID, 0, User1.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(User1, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same lookup as the first comment getter, reading the second comment field.
    ''' </summary>
    Friend Function API_GetClientComment2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments2 & """"
                    End If
                Else
                    Dim User1 As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments2 & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Same compare, assign, log and trigger sequence as the first comment setter, applied to the
    ''' second comment with slot number 1.
    ''' </summary>
    Friend Function API_SetClientComment2(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    Dim DeviationFromIt As Boolean = User1.PersonalInfo.Comments2 <> Params(1).Trim(" "c).Trim(""""c)
                    User1.PersonalInfo.Comments2 = Params(1).Trim(" "c).Trim(""""c)
                    If DeviationFromIt = True Then
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, User1.Autorize.ShortGUID, 1, User1.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(User1, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads the third comment, with the same removed-user rule as the other getters.
    ''' </summary>
    Friend Function API_GetClientComment3(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments3 & """"
                    End If
                Else
                    Dim User1 As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments3 & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Updates the third comment and logs slot 2 only when the text changes.
    ''' </summary>
    Friend Function API_SetClientComment3(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    Dim DeviationFromIt As Boolean = User1.PersonalInfo.Comments3 <> Params(1).Trim(" "c).Trim(""""c)
                    User1.PersonalInfo.Comments3 = Params(1).Trim(" "c).Trim(""""c)
                    If DeviationFromIt = True Then
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, User1.Autorize.ShortGUID, 2, User1.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(User1, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads the fourth comment, with the same removed-user rule.
    ''' </summary>
    Friend Function API_GetClientComment4(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments4 & """"
                    End If
                Else
                    Dim User1 As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Comments4 & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Updates the fourth comment and logs slot 3 only when the text changes.
    ''' </summary>
    Friend Function API_SetClientComment4(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    Dim DeviationFromIt As Boolean = User1.PersonalInfo.Comments4 <> Params(1).Trim(" "c).Trim(""""c)
                    User1.PersonalInfo.Comments4 = Params(1).Trim(" "c).Trim(""""c)
                    If DeviationFromIt = True Then
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, User1.Autorize.ShortGUID, 3, User1.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(User1, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the client's first information field, quoted, searching removed users during the
    ''' removal trigger.
    ''' </summary>
    Friend Function API_GetPersonalInformation(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Inform & """"
                    End If
                Else
                    Dim User1 As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Inform & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Replaces the first information field. Changes are logged as ClientSetInformation with slot
    ''' 0, and identical text is not logged.
    ''' </summary>
    Friend Function API_SetPersonalInformation(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    Dim DeviationFromIt As Boolean = User1.PersonalInfo.Inform <> Params(1).Trim(" "c).Trim(""""c)
                    User1.PersonalInfo.Inform = Params(1).Trim(" "c).Trim(""""c)
                    If DeviationFromIt = True Then
                        WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.Script, SE.GUID, User1.Autorize.ShortGUID, 0, User1.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(User1, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the second information field, with the same lookup rules.
    ''' </summary>
    Friend Function API_GetPersonalInformation2(ByVal Params() As String, ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger = False Then
                    Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Inform2 & """"
                    End If
                Else
                    Dim User1 As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(User1) = False Then
                        Return """" & User1.PersonalInfo.Inform2 & """"
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Replaces the second information field and logs slot 1 of ClientSetInformation only when the
    ''' text changes.
    ''' </summary>
    Friend Function API_SetPersonalInformation2(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 1 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    Dim DeviationFromIt As Boolean = User1.PersonalInfo.Inform2 <> Params(1).Trim(" "c).Trim(""""c)
                    User1.PersonalInfo.Inform2 = Params(1).Trim(" "c).Trim(""""c)
                    If DeviationFromIt = True Then
                        WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.Script, SE.GUID, User1.Autorize.ShortGUID, 1, User1.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(User1, Settings.TriggerAction.Edited, New Object() {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sets a personal fee as algorithm code Params(1) and amount Params(2), with an optional
    ''' Params(3) number of days after which the personal fee is scheduled to turn off. At least
    ''' three arguments are required. Non-numeric values make CInt or CSng throw out of this method.
    ''' </summary>
    Friend Function API_SetPersonalFee(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 2 Then
                Dim User1 As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(User1) = False Then
                    User1.Billing.PersonalFeeAlgoritm = CInt(Params(1).Trim(" "c).Trim(""""c))
                    ' BadDecimalSeparator is replaced with GoodDecimalSeparator before conversion,
                    ' so the amount parses the same whichever separator the script used.
                    User1.Billing.PersonalFee = CSng(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    ' Any earlier scheduled turn-off is cleared first. It comes back only when a
                    ' positive day count is supplied.
                    User1.Billing.PersonalFeePlaneDisable = False
                    If Params.Length > 3 Then
                        Params(3) = Params(3).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNothing(Params(3)) = False Then
                            If IsNumeric(Params(3)) Then
                                ' Zero or negative days, or non-numeric text, leave no turn-off
                                ' scheduled. A value of 1.5 sets the turn-off time 36 hours from
                                ' now.
                                If CSng(Params(3)) > 0 Then
                                    User1.Billing.PersonalFeeDisableTime = Now.AddDays(CSng(Params(3)))
                                    User1.Billing.PersonalFeePlaneDisable = True
                                End If
                            End If
                        End If
                    End If
                    ' The action log entry is written on every call with the new algorithm code,
                    ' whether or not the values changed.
                    WriteActionLog(InitiatorAction.ClientSetPersonalFee, InitiatorType.Script, SE.GUID, User1.Autorize.ShortGUID, CInt(User1.Billing.PersonalFeeAlgoritm), User1.Autorize.Client, "", "")
                    Return True
                End If
            End If
        End If
        Return False
    End Function
End Module
End Namespace
