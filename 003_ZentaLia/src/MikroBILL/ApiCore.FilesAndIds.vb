' Script-engine API functions that act on clients, their services, tariffs, groups, files in the
' scripts folder and MikroTik connections, driven by a string parameter array and sometimes by the
' running ScriptEngine. Most run their parameters through GetVal first, and all wrap their work in
' Try, sending exceptions to ErrorToLog and falling back to False, an empty string or a quoted
' "0". Client edits follow a fixed order: find the client, fire preClientEditedNetIdent_Trigger
' and write an action log entry, change fields from a script array variable, then queue Edited and
' NetIdent actions on MyParams.TriggerActions. File functions build paths under
' ConfPath\Scripts\Files with runs of dots collapsed, and take an optional encoding parameter.
Imports System.Net
Imports System.Text
Imports System.IO
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports System.ServiceModel
Imports OpenPop.Mime
Imports System.Data.SqlTypes
Imports MySqlConnector
Imports System.Net.Mime.MediaTypeNames
Imports System.Reflection
Imports ConverterToRSC
Imports REST_API

Namespace ZentaLia
Partial Module ApiCore
    ''' <summary>
    ''' Copies fields from the script array variable named by Params(1) onto the client named by
    ''' Params(0), then queues trigger actions. It returns True once both the client and the
    ''' variable are found, even when the variable holds no array. When SE.FromRemoveUserTrigger is
    ''' set, the client is looked up among removed clients instead of active ones.
    ''' </summary>
    Friend Function API_SetClientAttributes(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            GetVal(Params(1))
            ' Colons in the client identifier become dots before the lookup, so "a:b" is searched
            ' as "a.b".
            Params(0) = Params(0).Replace(":", ".")
            If SE.FromRemoveUserTrigger = False Then
                Dim User As User = FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False, -1, False)
                If IsNothing(User) = False Then
                    ' The pre-edit trigger and the log entry run before any field changes, and
                    ' they run even if the variable lookup below finds nothing.
                    preClientEditedNetIdent_Trigger(User)
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")

                    Dim FromVar As VariablesInfo = GetVariable(Params(1).Trim(" "), SE)
                    If IsNothing(FromVar) = False Then
                        If IsNothing(FromVar.Value) = False Then
                            If TypeOf FromVar.Value Is Array Then
                                ' Array slots map by position: 0 client, 1 IP, 2 MAC, 3 login, 4
                                ' password, 5 address, 6 BornDate, 7 BornIn, 8 FIO2, 9 mobile, 10
                                ' mail. A slot holding "NOTHING" leaves that field as it is. IP
                                ' and MAC change only the first IP_MAC entry. An array with fewer
                                ' than eleven slots throws at the first missing index, after the
                                ' earlier fields have been set, and the Catch returns False.
                                If FromVar.Value(0) <> "NOTHING" Then User.Autorize.Client = FromVar.Value(0)
                                If FromVar.Value(1) <> "NOTHING" Then User.Autorize.IP_MAC(0).IP = FromVar.Value(1)
                                If FromVar.Value(2) <> "NOTHING" Then User.Autorize.IP_MAC(0).MAC = FromVar.Value(2)
                                If FromVar.Value(3) <> "NOTHING" Then User.Autorize.Login = FromVar.Value(3)
                                If FromVar.Value(4) <> "NOTHING" Then User.Autorize.Pass = FromVar.Value(4)
                                If FromVar.Value(5) <> "NOTHING" Then User.PersonalInfo.Address = FromVar.Value(5)
                                If FromVar.Value(6) <> "NOTHING" Then User.PersonalInfo.BornDate = FromVar.Value(6)
                                If FromVar.Value(7) <> "NOTHING" Then User.PersonalInfo.BornIn = FromVar.Value(7)
                                If FromVar.Value(8) <> "NOTHING" Then User.PersonalInfo.FIO2 = FromVar.Value(8)
                                If FromVar.Value(9) <> "NOTHING" Then User.PersonalInfo.MobileTel = FromVar.Value(9)
                                If FromVar.Value(10) <> "NOTHING" Then User.PersonalInfo.Mail = FromVar.Value(10)
                            End If
                        End If

                        ' The Edited and NetIdent actions are only queued here; the four False
                        ' flags are passed to the Edited action as given.
                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, Settings.TriggerAction.Edited, {False, False, False, False}))
                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, Settings.TriggerAction.NetIdent, New Object() {}))
                        Return True
                    End If
                End If
            Else
                ' Same steps as the active-client branch, but the client comes from
                ' FindRemovedUSRindex2.
                Dim User As User = FindRemovedUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), -1)
                If IsNothing(User) = False Then
                    preClientEditedNetIdent_Trigger(User)
                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Script, SE.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")

                    Dim FromVar As VariablesInfo = GetVariable(Params(1).Trim(" "), SE)
                    If IsNothing(FromVar) = False Then
                        If IsNothing(FromVar.Value) = False Then
                            If TypeOf FromVar.Value Is Array Then
                                If FromVar.Value(0) <> "NOTHING" Then User.Autorize.Client = FromVar.Value(0)
                                If FromVar.Value(1) <> "NOTHING" Then User.Autorize.IP_MAC(0).IP = FromVar.Value(1)
                                If FromVar.Value(2) <> "NOTHING" Then User.Autorize.IP_MAC(0).MAC = FromVar.Value(2)
                                If FromVar.Value(3) <> "NOTHING" Then User.Autorize.Login = FromVar.Value(3)
                                If FromVar.Value(4) <> "NOTHING" Then User.Autorize.Pass = FromVar.Value(4)
                                If FromVar.Value(5) <> "NOTHING" Then User.PersonalInfo.Address = FromVar.Value(5)
                                If FromVar.Value(6) <> "NOTHING" Then User.PersonalInfo.BornDate = FromVar.Value(6)
                                If FromVar.Value(7) <> "NOTHING" Then User.PersonalInfo.BornIn = FromVar.Value(7)
                                If FromVar.Value(8) <> "NOTHING" Then User.PersonalInfo.FIO2 = FromVar.Value(8)
                                If FromVar.Value(9) <> "NOTHING" Then User.PersonalInfo.MobileTel = FromVar.Value(9)
                                If FromVar.Value(10) <> "NOTHING" Then User.PersonalInfo.Mail = FromVar.Value(10)
                            End If
                        End If

                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, Settings.TriggerAction.Edited, {False, False, False, False}))
                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, Settings.TriggerAction.NetIdent, New Object() {}))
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
    ''' Replaces the value of the array variable Params(1) with the names of the services attached
    ''' to client Params(0).
    ''' </summary>
    Friend Function API_GetEnabledServices(ByVal Params() As String, ByVal SE As ScriptEngine) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            GetVal(Params(1))
            Params(0) = Params(0).Replace(":", ".")
            Dim User As User = FindUSRindex2(Params(0).Trim(" ").Trim(Chr(34)), Nothing, False, -1, False)
            If IsNothing(User) = False Then
                Dim FromVar As VariablesInfo = GetVariable(Params(1).Trim(" "), SE)
                If IsNothing(FromVar) = False Then
                    If IsNothing(FromVar.Value) = False Then
                        If TypeOf FromVar.Value Is Array Then
                            Dim outBuff As New List(Of String)
                            ' The loop walks from the last service to the first, so the output is
                            ' reversed: services A, B, C give {C, B, A}. Entries without a
                            ' DstService are skipped.
                            For iter As Integer = User.Billing.CurServices.Count - 1 To 0 Step -1
                                Dim srv As CustomServiceInfo = User.Billing.CurServices(iter).DstService
                                If IsNothing(srv) = False Then
                                    outBuff.Add(srv.Name)
                                End If
                            Next
                            ' The variable's old contents are discarded. This path is only reached
                            ' if the variable already held an array.
                            FromVar.Value = outBuff.ToArray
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
    ''' <summary>
    ''' Writes Params(1) plus NewLineConst to the file named by Params(0) under the scripts folder,
    ''' replacing any existing content. An optional Params(2) chooses the encoding.
    ''' </summary>
    Friend Function API_WriteLineInNewFile(ByVal Params() As String) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            GetVal(Params(1))
            Params(0) = Params(0).Replace(":", ".")
            ' Repeats until no ".." remains. For example, "a....txt" becomes "a..txt" and then
            ' "a.txt", so the resulting name never contains "..".
            While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            End While
            Params(1) &= NewLineConst
            ' Grows the array to four elements while keeping the existing values, so Params(2) can
            ' be read when the script passed only two; the new slot starts as Nothing.
            ReDim Preserve Params(3)
            If IsNothing(Params(2)) = True Then
                Params(2) = ""
            Else
                Params(2) = Params(2).Trim(" ").Trim(Chr(34))
            End If
            ' The default is UTF-8 without a byte order mark.
            Dim Code As Encoding = New UTF8Encoding(False)
            Try
                If Params(2).Length > 0 Then
                    ' A numeric Params(2) such as "65001" is taken as a code page; anything else
                    ' is taken as an encoding name. Any failure from GetEncoding is swallowed, so
                    ' the UTF-8 default stays.
                    If IsNumeric(Params(2)) = True Then
                        Code = Encoding.GetEncoding(CInt(Params(2)))
                    Else
                        Code = Encoding.GetEncoding(Params(2))
                    End If
                End If
            Catch ex As Exception

            End Try
            ' The folder and the cleaned name are joined, then passed through PreparePath before
            ' writing.
            Dim Filename As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))

            File.WriteAllText(Filename, Params(1), Code)
            Return True
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        ' Returns False when the write threw; the error reaches the log.
        Return False
    End Function
    ''' <summary>
    ''' Same parameter handling as API_WriteLineInNewFile, except that colons in the name are not
    ''' turned into dots. AppendAllText adds the text to the end of the file and creates the file if
    ''' it is missing.
    ''' </summary>
    Friend Function API_AppendLineInFile(ByVal Params() As String) As Boolean
        Try
            If Params.Length < 2 Then Return ""
            GetVal(Params(0))
            GetVal(Params(1))
            Params(1) &= NewLineConst
            While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            End While
            ReDim Preserve Params(3)
            If IsNothing(Params(2)) = True Then
                Params(2) = ""
            Else
                Params(2) = Params(2).Trim(" ").Trim(Chr(34))
            End If
            Dim Code As Encoding = New UTF8Encoding(False)
            Try
                If Params(2).Length > 0 Then
                    If IsNumeric(Params(2)) = True Then
                        Code = Encoding.GetEncoding(CInt(Params(2)))
                    Else
                        Code = Encoding.GetEncoding(Params(2))
                    End If
                End If

            Catch ex As Exception

            End Try
            Dim Filename As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))

            File.AppendAllText(Filename, Params(1), Code)
            Return True
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Deletes the named file under the scripts folder and returns whether it existed beforehand,
    ''' so a missing file gives False without an exception.
    ''' </summary>
    Friend Function API_DeleteFile(ByVal Params() As String) As Boolean
        Try
            If Params.Length < 1 Then Return False
            GetVal(Params(0))
            While InStr(Params(0), "..") > 0
                Params(0) = Params(0).Replace("..", ".")
            End While
            Dim Filename As String = PreparePath(ConfPath & "\Scripts\Files\" & Params(0))
            Dim Res As Boolean = File.Exists(Filename)
            If Res = True Then
                File.Delete(Filename)
            End If
            Return Res
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns the client's ShortGUID wrapped in double quotes. No parameter, an unknown client or
    ''' an exception all give a quoted 0. Params(0) is not trimmed or colon-converted here.
    ''' </summary>
    Friend Function API_GetClientID(ByVal Params() As String) As String
        Try
            If Params.Length = 0 Then
                Return Chr(34) & 0 & Chr(34)
            End If
            GetVal(Params(0))
            Dim User As User = FindUSRindex2(Params(0), Nothing, False, -1, False)
            If IsNothing(User) = True Then
                Return Chr(34) & 0 & Chr(34)
            End If
            Return Chr(34) & User.Autorize.ShortGUID & Chr(34)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return Chr(34) & 0 & Chr(34)
        End Try
    End Function
    ''' <summary>
    ''' Same quoted-result rules as API_GetClientID, but returns the GUID of the tariff that
    ''' FindTarifIndex finds.
    ''' </summary>
    Friend Function API_GetTarifID(ByVal Params() As String) As String
        Try
            If Params.Length = 0 Then
                Return Chr(34) & 0 & Chr(34)
            End If
            GetVal(Params(0))
            Dim Tarif As TarifInfo = FindTarifIndex(Params(0), False, Nothing)
            If IsNothing(Tarif) = True Then
                Return Chr(34) & 0 & Chr(34)
            End If
            Return Chr(34) & Tarif.GUID & Chr(34)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return Chr(34) & 0 & Chr(34)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, returning the GUID of the group that FindGroupIndex finds.
    ''' </summary>
    Friend Function API_GetGroupID(ByVal Params() As String) As String
        Try
            If Params.Length = 0 Then
                Return Chr(34) & 0 & Chr(34)
            End If
            GetVal(Params(0))
            Dim Group As GroupInfo = FindGroupIndex(Params(0))
            If IsNothing(Group) = True Then
                Return Chr(34) & 0 & Chr(34)
            End If
            Return Chr(34) & Group.GUID & Chr(34)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return Chr(34) & 0 & Chr(34)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, returning the GUID of the service that FindServiceIndex finds.
    ''' </summary>
    Friend Function API_GetServiceID(ByVal Params() As String) As String
        Try
            If Params.Length = 0 Then
                Return Chr(34) & 0 & Chr(34)
            End If
            GetVal(Params(0))
            Dim Service As CustomServiceInfo = FindServiceIndex(Params(0))
            If IsNothing(Service) = True Then
                Return Chr(34) & 0 & Chr(34)
            End If
            Return Chr(34) & Service.GUID & Chr(34)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return Chr(34) & 0 & Chr(34)
        End Try
    End Function
    ''' <summary>
    ''' Reports the LogedIn flag of the MikroTik object whose index FindTikIndex returns; a negative
    ''' index means not found and gives False.
    ''' </summary>
    Friend Function API_IsMikroTikConnected(ByVal Params() As String) As Boolean
        Try
            If Params.Length = 0 Then
                Return False
            End If
            GetVal(Params(0))
            Dim Index As Integer = FindTikIndex(Params(0), -1, True)
            If Index < 0 Then
                Return False
            End If
            Return MyParams.MTikObjects(Index).MTik.LogedIn
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The count of connection entries is converted to a string by the return type.
    ''' </summary>
    Friend Function API_GetCountMikroTiks(ByVal Params() As String) As String
        Try
            Return MyParams.ConnectParams.Count
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Params(0) is a numeric index into ConnectParams. The result joins the first ConnectionArray
    ''' entry and the port with a colon. A non-numeric or out-of-range index throws, and the empty
    ''' string is returned after logging.
    ''' </summary>
    Friend Function API_GetMikroTikName(ByVal Params() As String) As String
        Try
            Dim Buff As String = Chr(34) & Chr(34)
            GetVal(Params(0))
            Buff = MyParams.ConnectParams(CInt(Params(0))).ConnectionArray(0) & ":" & MyParams.ConnectParams(CInt(Params(0))).Port
            Return Buff
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Pings the host in Params(0). When CheckIP returns Bad_Data_Color, the value is treated as a
    ''' host name and resolved through DNS first.
    ''' </summary>
    Friend Function API_Ping(ByVal Params() As String) As Boolean
        Try
            If Params.Length = 0 Then
                Return False
            End If
            Dim Res As Drawing.Color = CheckIP(Params(0), True, -1, -1, False, -1, True)
            Dim IP As String = Params(0)
            If Res = Bad_Data_Color Then
                ' Uses the first resolved address. A failed lookup throws, which is logged, and
                ' False is returned.
                IP = Dns.GetHostEntry(Params(0)).AddressList(0).ToString
            End If
            ' VB's Or does not short-circuit, so all three PingTo calls always run, and the result
            ' is True if any one of them succeeded.
            Return PingTo(IP, 3333) Or PingTo(IP, 3333) Or PingTo(IP, 3333)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Removes, from the interface-balance list of the MikroTik named by Params(0), the entry whose
    ''' InterfaceNameUP equals Params(1) in upper case. An index outside ConnectParams gives False.
    ''' </summary>
    Friend Function API_RemoveFromInterfaceBallance(ByVal Params() As String) As Boolean
        Try
            If Params.Length = 0 Then
                Return False
            End If
            GetVal(Params(0))
            GetVal(Params(1))
            ' Params(1) is upper-cased because InterfaceNameUP is compared as is, so the script's
            ' casing of the interface name does not matter.
            Params(1) = Params(1).ToUpper
            Dim Index As Integer = FindTikIndex(Params(0), -1, True)
            If Index > -1 And Index < MyParams.ConnectParams.Count Then
                ' Scans from the end, removes the first match it meets and returns True at once.
                ' If nothing matches, the function falls through to False.
                For iter As Integer = MyParams.ConnectParams(Index).InterfaceBallance.Count - 1 To 0 Step -1
                    If MyParams.ConnectParams(Index).InterfaceBallance(iter).InterfaceNameUP = Params(1) Then
                        MyParams.ConnectParams(Index).InterfaceBallance.RemoveAt(iter)
                        Return True
                    End If
                Next
            Else
                Return False
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function
End Module
End Namespace
