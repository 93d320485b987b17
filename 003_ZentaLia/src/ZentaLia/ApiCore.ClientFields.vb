' Script-facing functions that read and change client records, run hashing and HTTP helpers, touch
' files and report counts. Each takes the raw argument strings of one script call, strips
' surrounding spaces and double quotes from them, and most resolve the first argument to a client
' through FindUSRindex2 before acting. Getters return their value wrapped in literal double
' quotes, or a quoted fallback when nothing matches; setters and actions return Boolean success.
' Edits that change a client queue a TriggerActionInfo on MyParams.TriggerActions, and most also
' write an action log entry; getters switch to the removed-client lookup when
' SE.FromRemoveUserTrigger is set.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Net.Mail
Imports System.IO
Imports Renci.SshNet

Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Imports ZentaLia.Core_Base


Namespace ZentaLia
Partial Module ApiCore


#Region "Users Function"
    ''' <summary>
    ''' Resets the month traffic of every client named in Params, one login per argument; names that
    ''' match no client are skipped silently, and the result is True whenever at least one argument
    ''' was given, even if none matched.
    ''' </summary>
    Friend Function API_ResetMonthTraffic(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For i = 0 To Params.Length - 1
                    ' Spaces are trimmed before quotes, so an argument such as ` "bob" ` becomes
                    ' bob, while `" bob "` keeps its inner spaces and becomes ` bob `; every
                    ' function here uses this same pattern.
                    Dim cUser = FindUSRindex2(Params(i).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then
                        ResetUserTraffic(cUser, ResetTrafficInfo.MonthTraffic, InitiatorType.Script, SE.GUID, False)
                        ' The new month start is stamped after ResetUserTraffic returns, so the
                        ' month-limit window is restarted from the moment of the script call.
                        cUser.MonthTrafLimits.CurMonthStart = Now
                    End If
                Next
                Return True
            Else : Return False : End If
        Else : Return False : End If
    End Function
    ''' <summary>
    ''' Same loop as API_ResetMonthTraffic, but for day traffic, and it leaves CurMonthStart
    ''' untouched.
    ''' </summary>
    Friend Function API_ResetDayTraffic(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For i = 0 To Params.Length - 1
                    Dim cUser = FindUSRindex2(Params(i).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then
                        ResetUserTraffic(cUser, ResetTrafficInfo.DayTraffic, InitiatorType.Script, SE.GUID, False)
                    End If
                Next
                Return True
            Else : Return False : End If
        Else : Return False : End If
    End Function
    ''' <summary>
    ''' Clears the scheduled tariff change date for each named client; it takes no SE argument, and
    ''' it queues no trigger action and writes no action log entry.
    ''' </summary>
    Friend Function API_ResetChangeTarifDate(Params() As String) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                For i = 0 To Params.Length - 1
                    Dim cUser = FindUSRindex2(Params(i).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then
                        ' Assigning Nothing resets the field to its type's default value, which
                        ' removes the pending change date.
                        cUser.Billing.NextTarifChangeDate = Nothing
                    End If
                Next
                Return True
            Else : Return False : End If
        Else : Return False : End If
    End Function
    ''' <summary>
    ''' There is no length check here, so an empty array loops zero times and still returns True;
    ''' only a Nothing array yields False.
    ''' </summary>
    Friend Function API_Disconnect(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            For i = 0 To Params.Length - 1
                Dim cUser = FindUSRindex2(Params(i).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then : UserDisconnect(cUser, InitiatorType.Script, SE.GUID) : End If
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Only the first argument is used. The block reason enum is returned as its integer value in
    ''' quotes, for example "3".
    ''' </summary>
    Friend Function API_GetBlockReason(Params() As String) As String
        If Not IsNothing(Params) Then
            Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
            If Not IsNothing(cUser) Then : Return """" & CStr(CInt(cUser.Billing.BlockReason)) & """" : End If
        End If
        ' Quoted -2 is the value scripts get when there are no arguments or no client matches.
        Return """-2"""
    End Function
    ''' <summary>
    ''' Returns the whole days left until the next tariff fee date, computed by BG_Fee from the
    ''' client's tariff and fee time.
    ''' </summary>
    Friend Function API_GetDaysBeforeSubscriptionFee(Params() As String) As String
        If Not IsNothing(Params) Then
            Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
            If Not IsNothing(cUser) Then
                Dim feedate = BG_Fee.GetNextTariffFeeDateFromDate(cUser, cUser.Billing.Tarif, cUser.Billing.FeeTime)
                ' Rounding up makes any part of a day count as a full day: 1.2 days left gives 2,
                ' and 0.1 gives 1. A date 0.5 days in the past gives Ceiling(-0.5), which is 0,
                ' while a date 1.5 days past gives -1.
                Dim cntDays As Integer = CInt(Math.Ceiling(CDbl((feedate - Now()).TotalDays)))
                Return """" & cntDays & """"
            End If
        End If
        ' Quoted 0 is returned when there are no arguments or no client matches, so scripts cannot
        ' tell that case apart from a fee due today.
        Return """0"""
    End Function
#End Region
#Region "String functions"

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the first argument and returns lowercase hex. The result is not
    ''' wrapped in quotes, unlike most getters here.
    ''' </summary>
    Friend Function API_MD5(Params() As String) As String
        If Not IsNothing(Params) Then
            Return GenerateMD5_UTF8(Params(0).Trim(CChar(" ")).Trim(CChar(""""))).ToLower
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Computes a SHA-1 digest of the UTF-8 bytes of the first argument and returns it as lowercase
    ''' hex, again without surrounding quotes.
    ''' </summary>
    Friend Function API_SHA1(Params() As String) As String
        If Not IsNothing(Params) Then
            Dim Sha1 As New System.Security.Cryptography.SHA1Managed
            Return GetHEHstringFromByteArray(Sha1.ComputeHash(Encoding.UTF8.GetBytes(Params(0).Trim(CChar(" ")).Trim(CChar(""""))))).ToLower
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Performs an HTTP request with positional arguments: URL, numeric method, post body, the name
    ''' of a script variable holding headers, and a numeric content type. Only the URL is required;
    ''' the rest fall back to GET, an empty body, no headers and URL-encoded content.
    ''' </summary>
    Friend Function API_HTTPRequest(Params() As String, SE As ScriptEngine) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then
                    Dim ret = ""
                    ' The URL only has quotes removed, not spaces, so surrounding spaces inside
                    ' the quotes are kept.
                    Dim _url = Params(0).Trim(CChar(""""))
                    Dim _postData = ""
                    Dim _headers() As String = {}
                    Dim method As WEB_Request_Action = WEB_Request_Action.rGET
                    Dim ContentType As WEB_CONTENT_TYPE = Core_Base.WEB_CONTENT_TYPE.URLENCODE
                    ' A non-numeric method argument is ignored and GET stays in effect; a numeric
                    ' one is cast straight to the enum, for example "1" selects the member with
                    ' value 1.
                    If Params.Length > 1 Then : If IsNumeric(Params(1).Trim(CChar(""""))) Then : method = CInt(Params(1).Trim(CChar(""""))) : End If : End If
                    ' The body is trimmed in the reverse order (quotes first, then spaces), so `"
                    ' a=1 "` becomes a=1.
                    If Params.Length > 2 Then : _postData = Params(2).Trim(CChar("""")).Trim(CChar(" ")) : End If
                    If Params.Length > 3 Then
                        ' The fourth argument is a variable name, not a value. GetVariable
                        ' resolves it in the calling script, and only an array value is used, with
                        ' each element converted to a string header; a scalar or missing variable
                        ' leaves the header list empty.
                        Dim Header As Core_Base.VariablesInfo = GetVariable(Params(3).Trim(CChar(" ")), SE)
                        If Not IsNothing(Header) Then
                            If Not IsNothing(Header.Value) Then
                                If TypeOf Header.Value Is System.Array Then
                                    ' The header array is resized to the variable's upper bound,
                                    ' so a three-element script array produces indexes 0 to 2.
                                    ReDim _headers(UBound(Header.Value))
                                    For w = 0 To UBound(Header.Value)
                                        _headers(w) = CStr(Header.Value(w))
                                    Next
                                End If
                            End If
                        End If
                    End If
                    If Params.Length > 4 Then : If IsNumeric(Params(4).Trim(CChar(""""))) Then : ContentType = CInt(Params(4).Trim(CChar(""""))) : End If : End If
                    ' The URL is registered with AddToGoodURL before the request is sent.
                    AddToGoodURL(_url)
                    ret = POSTWebRequest(_url, _postData, _headers, method, ContentType, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                    ' The response body is returned inside literal quotes. Quotes already in the
                    ' body are not escaped.
                    Return """" & ret & """"
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a network error, is logged and falls through to the unquoted
            ' empty string below.
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Percent-encodes the first argument with Uri.EscapeDataString, so a b&amp;c becomes
    ''' a%20b%26c, and returns it quoted. Any exception is logged and yields an unquoted empty
    ''' string.
    ''' </summary>
    Friend Function API_EscapeUriString(Params() As String) As String
        Try
            If Not IsNothing(Params) Then
                If Params.Length > 0 Then : Return """" & Uri.EscapeDataString(Params(0).Trim(CChar(""""))) & """" : End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function
#End Region

#Region "Other functions"
    ''' <summary>
    ''' Counts the clients assigned to the tariff named by the first argument. The name is
    ''' uppercased before lookup, and the uppercased value is written back into Params(0), which the
    ''' caller's array also sees.
    ''' </summary>
    Friend Function API_GetCountClientsInTarif(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Params(0) = Params(0).Trim(CChar(" ")).Trim(CChar("""")).ToUpper
                Dim cnt As Integer = 0
                Dim cTarif = FindTarifIndex(Params(0), False, Nothing)
                If Not IsNothing(cTarif) Then
                    cnt = cTarif.UsersFromTarif.Count
                End If
                ' On success the count is returned without quotes, and a missing tariff gives 0.
                ' Only the no-argument path returns a quoted "0".
                Return CStr(cnt)
            End If
        End If
        Return """0"""
    End Function
    ''' <summary>
    ''' Works like API_GetCountClientsInTarif, but uses FindGroupIndex and the group's member list.
    ''' It also uppercases the name and writes it back into Params(0).
    ''' </summary>
    Friend Function API_GetCountClientsInGroup(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Params(0) = Params(0).Trim(CChar(" ")).Trim(CChar("""")).ToUpper
                Dim cnt As Integer = 0
                Dim cgroup = FindGroupIndex(Params(0))
                If Not IsNothing(cgroup) Then
                    cnt = cgroup.UsersFromGroup.Count
                End If
                Return CStr(cnt)
            End If
        End If
        Return """0"""
    End Function
    ''' <summary>
    ''' Reads the total client count while holding the UsersArray lock, so the count is not taken
    ''' while another thread that also locks UsersArray is changing the list.
    ''' </summary>
    Friend Function API_GetCountClients() As String
        Try
            SyncLock UsersArray
                Return CStr(UsersArray.Count)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' An unquoted -1 signals that reading the count threw an exception.
        Return CStr(-1)
    End Function
#End Region

#Region "File System"
    ''' <summary>
    ''' Deletes the file named by the first argument and reports any exception as False.
    ''' </summary>
    Friend Function API_KillFile(Params() As String) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Try
                    ' Every colon becomes a dot before deletion, so C:\a.txt is passed to
                    ' File.Delete as C.\a.txt.
                    IO.File.Delete(Params(0).Trim(CChar(" ")).Trim(CChar("""")).Replace(":", "."))
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes the second argument as the whole content of a file, replacing any existing content.
    ''' The optional third argument names an encoding, either as a code page number or as an
    ''' encoding name.
    ''' </summary>
    Friend Function API_WriteToFile(Params() As String) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                ' Colons are turned into dots here as well, the same as in API_KillFile.
                Dim path = Params(0).Trim(CChar(" ")).Trim(CChar("""")).Replace(":", ".")
                Dim tickcount = GetNumOf(path, PathDelemiter, 0, Nothing)
                ' When GetNumOf reports zero PathDelemiter occurrences, the argument is treated as
                ' a bare file name and placed under ConfPath\Scripts\Files\ through PreparePath.
                If tickcount = 0 Then : path = PreparePath(ConfPath & "\Scripts\Files\" & path) : End If
                Try
                    ' Growing the array to four slots lets Params(1) and Params(2) be read even
                    ' when the script passed only a path; new slots are Nothing. Since the
                    ' parameter is ByVal, the caller's array keeps its length.
                    ReDim Preserve Params(3)
                    ' A missing encoding argument becomes an empty string, so the length check
                    ' below keeps the default encoding.
                    If IsNothing(Params(2)) Then
                        Params(2) = ""
                    Else
                        Params(2) = Params(2).Trim(CChar(" ")).Trim(CChar(""""))
                    End If
                    ' The default encoding is UTF-8 without a byte order mark, because the
                    ' constructor argument False suppresses the BOM.
                    Dim enc As System.Text.Encoding = New System.Text.UTF8Encoding(False)
                    Try
                        ' An unknown code page or encoding name throws inside this inner Try. The
                        ' exception is swallowed, so the write goes ahead in the default UTF-8.
                        If Params(2).Length > 0 Then
                            If IsNumeric(Params(2)) Then : enc = System.Text.Encoding.GetEncoding(CInt(Params(2)))
                            Else : enc = System.Text.Encoding.GetEncoding(Params(2)) : End If
                        End If
                    Catch ex As Exception
                    End Try
                    ' Only quotes are trimmed from the content, so leading and trailing spaces are
                    ' written. If no content argument was passed, Params(1) is Nothing, Trim
                    ' throws, and the outer Catch returns False.
                    IO.File.WriteAllText(path, Params(1).Trim(CChar("""")), enc)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
#End Region

#Region "System"
    ''' <summary>
    ''' Writes the first argument to the application log and returns True. It returns False only
    ''' when there are no arguments.
    ''' </summary>
    Friend Function API_WriteToLog(Params() As String) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then : WriteToLog(Params(0).Trim(CChar(" ")).Trim(CChar("""")), False)
            Else : Return False : End If
        Else
            Return False
        End If
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Looks up a client by contract number and returns that client's login in quotes. When no
    ''' client matches, it returns a pair of quotes with nothing between them.
    ''' </summary>
    Friend Function API_GetClientFromContract(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim cUser = FindUSRIndexFromContract(Params(0).Trim(CChar(" ")).Trim(CChar("""")))
                If Not IsNothing(cUser) Then : Return """" & cUser.Autorize.Login & """"
                Else : Return """""" : End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Finds the client that owns an IP address and returns its login in quotes, or empty quotes
    ''' when there is no match.
    ''' </summary>
    Friend Function API_GetClientFromIP(Params() As String) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                Dim cUser As User = Nothing
                Dim intIp = ConvertIPtoINT(Params(0).Trim(CChar(" ")).Trim(CChar("""")))
                ' A nonzero result from ConvertIPtoINT means the text parsed as an address, so the
                ' numeric lookup is used. Zero sends the raw text to FindUserFromIP_old.
                If intIp <> 0 Then
                    cUser = FindUserFromIP2(intIp, 0, Nothing, False, -1, Nothing, False)
                Else : cUser = FindUserFromIP_old(Params(0).Trim(CChar(" ")).Trim(CChar("""")), 0, Nothing, Nothing) : End If
                If Not IsNothing(cUser) Then : Return """" & cUser.Autorize.Login & """"
                Else : Return """""" : End If
            End If
        End If
        Return """"""
    End Function

#Region "Client Field"
    ''' <summary>
    ''' Reads a named custom field of a client. It needs both the login and the field name; with
    ''' fewer than two arguments, empty quotes are returned.
    ''' </summary>
    Friend Function API_GetClientField(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                ' During a remove-user trigger the client is looked up among removed clients, so
                ' scripts can still read fields of the client being deleted.
                If SE.FromRemoveUserTrigger Then
                    Dim cUser = FindRemovedUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), -1)
                    If Not IsNothing(cUser) Then
                        Dim ff = FindFieldInUser(cUser, Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                        If Not IsNothing(ff) Then
                            ' Array-valued fields cannot be passed back as one string, so they
                            ' come back as empty quotes, the same result as a missing field.
                            If Not IsArray(ff.FieldValue) Then : Return """" & ff.FieldValue & """"
                            Else : Return """""" : End If
                        End If
                    End If
                Else
                    Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then
                        Dim ff = FindFieldInUser(cUser, Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                        If Not IsNothing(ff) Then
                            If Not IsArray(ff.FieldValue) Then : Return """" & ff.FieldValue & """"
                            Else : Return """""" : End If
                        End If
                    End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Sets a custom field for a client from three arguments: the login, the field name and the new
    ''' value. It returns True once the client is found, even if the field name matches no field
    ''' definition.
    ''' </summary>
    Friend Function API_SetClientField(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) = True Then
            If Params.Length > 2 Then
                Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then
                    ' The field is resolved by name through FindFields2, and its GUID is what
                    ' AddFieldValue stores against the client.
                    Dim ff = FindFields2(Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                    If Not IsNothing(ff) Then
                        ' The net-ident trigger hook is called before the value changes.
                        preClientEditedNetIdent_Trigger(cUser)
                        Core_Base.AddFieldValue(cUser, ff.GUID, Params(2).Trim(CChar(" ")).Trim(CChar("""")))
                        ' Unlike the comment setters, this queues an Edited trigger every time,
                        ' even when the value is unchanged, and writes no action log entry. Its
                        ' last flag is False, where the comment setters pass True.
                        MyParams.TriggerActions.Add(New TriggerActionInfo(cUser, TriggerAction.Edited, {False, True, True, False}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
#End Region


    ''' <summary>
    ''' Returns the first comment field of a client in quotes. The removed-client lookup is used
    ''' during a remove-user trigger, and empty quotes are returned when there is no match.
    ''' </summary>
    Friend Function API_GetClientComment(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger Then
                    Dim cUser = FindRemovedUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), -1)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments & """" : End If
                Else
                    Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments & """" : End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Replaces the first comment field of a client. It returns True whenever the client exists,
    ''' whether or not the text changed.
    ''' </summary>
    Friend Function API_SetClientComment(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then
                    ' The old and new text are compared before assignment, so an identical value
                    ' writes no action log entry and fires no Edited trigger.
                    Dim isNeedToEvent As Boolean = (cUser.PersonalInfo.Comments <> Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                    cUser.PersonalInfo.Comments = Params(1).Trim(CChar(" ")).Trim(CChar(""""))
                    If isNeedToEvent Then
                        ' The number after the short GUID tells the comment slots apart in the
                        ' action log: 0 here, then 1, 2 and 3 for Comments2 to Comments4.
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, cUser.Autorize.ShortGUID, 0, cUser.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(cUser, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same as API_GetClientComment, but reads Comments2.
    ''' </summary>
    Friend Function API_GetClientComment2(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger Then
                    Dim cUser = FindRemovedUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), -1)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments2 & """" : End If
                Else

                    Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments2 & """" : End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Same change-detection flow as API_SetClientComment, for Comments2, logged with slot number
    ''' 1.
    ''' </summary>
    Friend Function API_SetClientComment2(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then
                    Dim isNeedToEvent As Boolean = (cUser.PersonalInfo.Comments2 <> Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                    cUser.PersonalInfo.Comments2 = Params(1).Trim(CChar(" ")).Trim(CChar(""""))
                    If isNeedToEvent Then
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, cUser.Autorize.ShortGUID, 1, cUser.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(cUser, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same as API_GetClientComment, but reads Comments3.
    ''' </summary>
    Friend Function API_GetClientComment3(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger Then
                    Dim cUser = FindRemovedUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), -1)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments3 & """" : End If
                Else

                    Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments3 & """" : End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Same change-detection flow as API_SetClientComment, for Comments3, logged with slot number
    ''' 2.
    ''' </summary>
    Friend Function API_SetClientComment3(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then
                    Dim isNeedToEvent As Boolean = (cUser.PersonalInfo.Comments3 <> Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                    cUser.PersonalInfo.Comments3 = Params(1).Trim(CChar(" ")).Trim(CChar(""""))
                    If isNeedToEvent Then
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, cUser.Autorize.ShortGUID, 2, cUser.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(cUser, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same as API_GetClientComment, but reads Comments4.
    ''' </summary>
    Friend Function API_GetClientComment4(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger Then
                    Dim cUser = FindRemovedUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), -1)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments4 & """" : End If
                Else

                    Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Comments4 & """" : End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Same change-detection flow as API_SetClientComment, for Comments4, logged with slot number
    ''' 3.
    ''' </summary>
    Friend Function API_SetClientComment4(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then
                    Dim isNeedToEvent As Boolean = (cUser.PersonalInfo.Comments4 <> Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                    cUser.PersonalInfo.Comments4 = Params(1).Trim(CChar(" ")).Trim(CChar(""""))
                    If isNeedToEvent Then
                        WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Script, SE.GUID, cUser.Autorize.ShortGUID, 3, cUser.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(cUser, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the client's Inform text in quotes, using the removed-client lookup during a
    ''' remove-user trigger, and empty quotes when there is no match.
    ''' </summary>
    Friend Function API_GetPersonalInformation(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger Then
                    Dim cUser = FindRemovedUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), -1)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Inform & """" : End If
                Else

                    Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Inform & """" : End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Replaces the client's Inform text. The action log entry and Edited trigger are produced only
    ''' when the text actually changes, and the result is True whenever the client exists.
    ''' </summary>
    Friend Function API_SetPersonalInformation(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) = True Then
            If Params.Length > 1 Then
                Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then
                    Dim isNeedToEvent As Boolean = (cUser.PersonalInfo.Inform <> Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                    cUser.PersonalInfo.Inform = Params(1).Trim(CChar(" ")).Trim(CChar(""""))
                    If isNeedToEvent Then
                        ' Information edits are logged as ClientSetInformation rather than
                        ' ClientSetComment, and 0 marks the first information slot.
                        WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.Script, SE.GUID, cUser.Autorize.ShortGUID, 0, cUser.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(cUser, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same as API_GetPersonalInformation, but reads Inform2.
    ''' </summary>
    Friend Function API_GetPersonalInformation2(Params() As String, SE As ScriptEngine) As String
        If Not IsNothing(Params) Then
            If Params.Length > 0 Then
                If SE.FromRemoveUserTrigger Then
                    Dim cUser = FindRemovedUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), -1)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Inform2 & """" : End If
                Else

                    Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                    If Not IsNothing(cUser) Then : Return """" & cUser.PersonalInfo.Inform2 & """" : End If
                End If
            End If
        End If
        Return """"""
    End Function
    ''' <summary>
    ''' Same flow as API_SetPersonalInformation, for Inform2, logged with slot number 1.
    ''' </summary>
    Friend Function API_SetPersonalInformation2(Params() As String, SE As ScriptEngine) As Boolean
        If Not IsNothing(Params) Then
            If Params.Length > 1 Then
                Dim cUser = FindUSRindex2(Params(0).Trim(CChar(" ")).Trim(CChar("""")), Nothing, False)
                If Not IsNothing(cUser) Then
                    Dim isNeedToEvent As Boolean = (cUser.PersonalInfo.Inform2 <> Params(1).Trim(CChar(" ")).Trim(CChar("""")))
                    cUser.PersonalInfo.Inform2 = Params(1).Trim(CChar(" ")).Trim(CChar(""""))
                    If isNeedToEvent Then
                        WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.Script, SE.GUID, cUser.Autorize.ShortGUID, 1, cUser.Autorize.Client, "", "")
                        MyParams.TriggerActions.Add(New TriggerActionInfo(cUser, TriggerAction.Edited, {False, True, True, True}))
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function

End Module
End Namespace
