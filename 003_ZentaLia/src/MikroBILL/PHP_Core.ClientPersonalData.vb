' Answers one cashier-terminal request about a client's personal data. The item is chosen by
' Path(3): a missing Value means read, and a present Value means write Value("value"). Replies go
' back through SBG, either as a GoodAction answer from MakePHPanswer or as an error from
' SendPHPerror, and both echo the request path. ShowPersonalInfo gates the whole routine, and
' every write also needs EditClient. CMD_Level marks the depth an item allows and is compared with
' BasePathLevel to reject over-long paths. Custom fields are found through FindIndexCore and
' MyParams.FieldsList under FIELDS and FIELD, and each successful PersonalInfo write also calls
' WriteActionLog.
Imports System.Net.Sockets
Imports Newtonsoft.Json.Linq

Namespace ZentaLia
Partial Module PHP_Core

    ''' <summary>
    ''' Path is read from index 3 upward, so a caller must pass at least four segments, and at least
    ''' six for a FIELD request. Value is Nothing for reads; for writes its "value" entry carries
    ''' the new data, and a missing "value" key makes Dictionary.Item throw. CMD_Level is ByRef, so
    ''' the level set below (3, or 5 inside FIELD) stays visible to the caller after this returns.
    ''' </summary>
    Friend Sub PHP_Client_PersonalDataInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, ByVal Usr As User, ByVal SBG As ServiceBG, ByVal CIND As Settings.CashierInfo, ByVal client As TcpClient, ByVal Value As Dictionary(Of String, Object), PHPterminl As Settings.ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        ' Holds the parsed date for date-typed custom-field writes under FIELD. It is read only
        ' after GetDateFromWEBformat reports success, so a failed parse never reaches a stored
        ' value.
        Dim TempDateTime As DateTime

        ' ShowPersonalInfo gates reads and writes alike. A cashier without it gets a Permissoins
        ' error carrying the cashier login, whatever the path, and never reaches Bad_Path.
        If CIND.CheckPermission(CashierPermission.ShowPersonalInfo) Then
            ' Level 3 is the depth the plain items accept. Each item then requires BasePathLevel -
            ' 1 <= CMD_Level. A BasePathLevel of 4 gives 3 <= 3 and is handled, while 5 gives 4 >
            ' 3 and jumps to Bad_Path.
            CMD_Level = 3

            ' The segment is upper-cased before matching, so "fio", "Fio" and "FIO" all select the
            ' same branch. A name not listed, including an empty segment, falls to Case Else and
            ' Bad_Path.
            Select Case Path(3).ToUpper
                Case "FIELDS"
                    ' FIELDS never looks at Value, so a request that carries one gets the same
                    ' GUID list as a plain read rather than ReadonlyErr.
                    If BasePathLevel - 1 <= CMD_Level Then

                        Dim SB As New Text.StringBuilder

                        SB.Append("[")
                        ' Walks FieldsList from the last index down to 0, so the GUIDs come out in
                        ' reverse list order. With GUIDs g0, g1 and g2 at indices 0 to 2, the text
                        ' is [g2,g1,g0]. An empty list skips the loop and gives [].
                        For i As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                            Dim Field = MyParams.FieldsList(i)
                            ' The comma is added only while i > 0, so the index-0 entry, written
                            ' last, closes the list without a trailing comma. Each GUID is
                            ' appended in its plain string form with no JSON quoting.
                            SB.Append(Field.GUID & If(i > 0, ",", ""))
                        Next
                        SB.Append("]")
                        ' Every reply here echoes the request as Path joined with "." and with
                        ' trailing dots trimmed. A path whose last segments are empty is therefore
                        ' echoed without the dangling dots.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(SB.ToString, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)

                        SB.Clear()
                        SB = Nothing
                    Else
                        GoTo Bad_Path
                    End If

                Case "FIELD"
                    ' The field ID in Path(4) must pass IsNumeric before any lookup. Text such as
                    ' "abc" is answered with Bad_ID and the message "Bad field ID!" further down.
                    If IsNumeric(Path(4)) Then
                        ' FindFields turns the ID into a field definition, or Nothing when no
                        ' field matches. Nothing leads to a Not_found reply, and a definition
                        ' decides which sub-items are readable or writable.
                        Dim TargetField = FindIndexCore.FindFields(Path(4))
                        If Not IsNothing(TargetField) Then
                            ' The FIELD sub-item sits at Path(5), two segments deeper than a plain
                            ' item. The level therefore rises to 5 here, and a BasePathLevel up to
                            ' 6 passes the check below.
                            CMD_Level = 5
                            If BasePathLevel - 1 <= CMD_Level Then

                                ' Sub-item names are upper-cased as well. An unknown one reaches
                                ' Case Else and Bad_Path, and so does a depth check that fails.
                                Select Case Path(5).ToUpper
                                    Case "FIELDNAME"
                                        ' FIELDNAME comes from the field definition alone and does
                                        ' not depend on this client. Any Value is refused with
                                        ' ReadonlyErr.
                                        If IsNothing(Value) Then
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(TargetField.FieldName, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                        End If

                                    Case "FIELDVALUE"
                                        ' The read side needs only the outer ShowPersonalInfo
                                        ' permission. It looks up this client's entry for the
                                        ' field's GUID.
                                        If IsNothing(Value) Then
                                            Dim ReturnValue As String = ""
                                            Dim fv = FindIndexCore.FindFieldInUser(Usr, TargetField.GUID)
                                            ' An array-valued entry reports only element 0, and a
                                            ' client with no entry for the field is answered with
                                            ' the empty string. An entry holding {"x", 5, 2.5}
                                            ' answers "x".
                                            If Not IsNothing(fv) Then ReturnValue = If(IsArray(fv.FieldValue), fv.FieldValue(0), fv.FieldValue)
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ReturnValue, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)

                                        Else
                                            ' EditClient is checked before the field type. A
                                            ' cashier without it gets Permissoins even when the
                                            ' field's type is one that would be refused as
                                            ' read-only.
                                            If Not CIND.CheckPermission(CashierPermission.EditClient) Then
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                                            ElseIf TargetField.FieldType = FieldTypeInfo.DateValue Or TargetField.FieldType = FieldTypeInfo.FlagValue Or TargetField.FieldType = FieldTypeInfo.IP_Address Or TargetField.FieldType = FieldTypeInfo.MAC_Address Or TargetField.FieldType = FieldTypeInfo.TextValue Or TargetField.FieldType = FieldTypeInfo.NumValue Or TargetField.FieldType = FieldTypeInfo.ListValue Then
                                                ' A fresh lookup against the same user finds the
                                                ' entry to update in place. Nothing means the client
                                                ' has no entry for this field yet.
                                                Dim fv = FindIndexCore.FindFieldInUser(Usr, TargetField.GUID)
                                                If Not IsNothing(fv) Then
                                                    ' Date fields are parsed and stored as a DateTime
                                                    ' rather than as the request's raw value.
                                                    If TargetField.FieldType = FieldTypeInfo.DateValue Then
                                                        ' The parsed date comes back through TempDateTime.
                                                        ' On failure nothing is assigned and Bad_Date is
                                                        ' sent, so the stored value stays as it was.
                                                        If GetDateFromWEBformat(Value.Item("value"), TempDateTime) Then
                                                            fv.FieldValue = TempDateTime
                                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                        Else
                                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                                        End If
                                                    Else
                                                        ' An array-valued entry keeps its other elements and
                                                        ' replaces only element 0, the same element the read
                                                        ' side returns. For {"x", 5, 2.5}, writing "y" gives
                                                        ' {"y", 5, 2.5}.
                                                        If IsArray(fv.FieldValue) Then
                                                            fv.FieldValue(0) = Value.Item("value")
                                                        Else
                                                            ' A scalar entry is replaced whole by the object the
                                                            ' request carried, with no conversion based on the
                                                            ' field type.
                                                            fv.FieldValue = Value.Item("value")
                                                        End If
                                                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                    End If
                                                Else
                                                    ' With no entry yet, AddFieldValue receives this
                                                    ' user, the field GUID and the raw request value for
                                                    ' every writable type, with no date parse on this
                                                    ' path.
                                                    AddFieldValue(Usr, TargetField.GUID, Value.Item("value"))
                                                    ' Writes to custom fields reply OK without calling
                                                    ' WriteActionLog, unlike the PersonalInfo items
                                                    ' further down.
                                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                                End If
                                            Else
                                                ' The definition's type is not among the seven
                                                ' writable ones, so the value is left untouched.
                                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                            End If

                                        End If

                                    ' PARENTOBJECTID reads element 1 of a Stock field's array
                                    ' value. Writes are refused with ReadonlyErr.
                                    Case "PARENTOBJECTID"
                                        If IsNothing(Value) Then
                                            ' -1 is the answer when the entry is missing, when it
                                            ' is not Stock, when it is not an array, or when the
                                            ' array is too short.
                                            Dim ReturnValue As Long = -1
                                            Dim fv = FindIndexCore.FindFieldInUser(Usr, TargetField.GUID)
                                            If Not IsNothing(fv) Then
                                                ' This tests the client entry's own FieldType, not
                                                ' the definition's TargetField.FieldType used by the
                                                ' FIELDVALUE branch.
                                                If fv.FieldType = FieldTypeInfo.Stock Then
                                                    If IsArray(fv.FieldValue) Then
                                                        ' UBound > 0 means at least two elements, so index 1
                                                        ' exists. A three-element array {a, 7, 2.5} answers
                                                        ' 7, and a one-element array leaves the answer at
                                                        ' -1.
                                                        If UBound(fv.FieldValue) > 0 Then
                                                            ReturnValue = fv.FieldValue(1)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ReturnValue, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                        End If

                                    ' PARENTOBJECTAMOUNT applies the same Stock and array tests as
                                    ' PARENTOBJECTID but reads element 2 instead.
                                    Case "PARENTOBJECTAMOUNT"
                                        If IsNothing(Value) Then
                                            ' 0 is the answer whenever no amount can be read, the
                                            ' same fallback as for an entry that is missing or not
                                            ' Stock.
                                            Dim ReturnValue As Decimal = 0
                                            Dim fv = FindIndexCore.FindFieldInUser(Usr, TargetField.GUID)
                                            If Not IsNothing(fv) Then
                                                If fv.FieldType = FieldTypeInfo.Stock Then
                                                    If IsArray(fv.FieldValue) Then
                                                        ' UBound > 1 requires at least three elements for
                                                        ' index 2. {a, 7, 2.5} answers 2.5, while the
                                                        ' two-element {a, 7} answers 0 even though
                                                        ' PARENTOBJECTID would return 7 for it.
                                                        If UBound(fv.FieldValue) > 1 Then
                                                            ReturnValue = fv.FieldValue(2)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(ReturnValue, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                        Else
                                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                        End If

                                    Case Else
                                        GoTo Bad_Path
                                End Select

                            Else
                                GoTo Bad_Path
                            End If
                        Else
                            ' The ID was numeric, but FindFields found no matching definition.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Not_found, Path.ToArray.MyJoin(".").TrimEnd("."c), "Field not found!")
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_ID, Path.ToArray.MyJoin(".").TrimEnd("."c), "Bad field ID!")
                    End If

                ' FIO reads and writes PersonalInfo.FIO2. This setter assigns first, then sends
                ' OK, then logs. Most setters below send OK before assigning.
                Case "FIO"
                    If BasePathLevel - 1 <= CMD_Level Then
                        ' A request with no Value is a read and needs no EditClient. A request
                        ' with a Value is a write and needs it.
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.FIO2, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                Usr.PersonalInfo.FIO2 = Value.Item("value")
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                ' The log entry names the cashier's GUID as initiator through
                                ' CashierAPI, along with the client's Autorize ShortGUID and
                                ' Client. Every setter in this routine passes the same 0 and empty
                                ' strings.
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' ADDRESS, ADDRESS2 and ADDRESSCOMPONENTS are read-only here. Any Value returns
                ' ReadonlyErr without checking EditClient, so even an editing cashier cannot
                ' change them through this routine.
                Case "ADDRESS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Address, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' ADDRESS2 follows ADDRESS exactly, only reading PersonalInfo.Address2 instead.
                Case "ADDRESS2"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Address2, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' ZIP_CODE keeps the same member name in PersonalInfo. A write needs EditClient
                ' and is logged as ClientEdited.
                Case "ZIP_CODE"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.ZIP_CODE, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                ' In this and most later setters the OK reply goes out before the
                                ' assignment and the log entry.
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.ZIP_CODE = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' ADDRESSCOMPONENTS returns AddressComponentsStr as a JSON array of strings, in
                ' index order.
                Case "ADDRESSCOMPONENTS"
                    If BasePathLevel - 1 <= CMD_Level Then

                        If IsNothing(Value) Then
                            Dim SB As New Text.StringBuilder
                            SB.Append("[")
                            ' Runs over indices 0 to Length - 1 in order, so an empty array skips
                            ' the loop and yields [].
                            For i As Integer = 0 To Usr.PersonalInfo.AddressComponentsStr.Length - 1
                                ' JsonConvert.ToString quotes and escapes each element, and a
                                ' Nothing element becomes "" first. {"A", Nothing, "B"} gives
                                ' ["A","","B"]. The comma is left off after the last index.
                                SB.Append(Newtonsoft.Json.JsonConvert.ToString(If(Usr.PersonalInfo.AddressComponentsStr(i), "")) & If(i < Usr.PersonalInfo.AddressComponentsStr.Length - 1, ",", ""))
                            Next
                            SB.Append("]")
                            ' Unlike FIELDS, the elements here are proper JSON strings.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(SB.ToString, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)

                            SB.Clear()
                            SB = Nothing
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' LEGALADDRESS maps to PersonalInfo.LegalAddress and, unlike ADDRESS, is writable
                ' when EditClient is held.
                Case "LEGALADDRESS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.LegalAddress, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then

                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.LegalAddress = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' MAILINGADDRESS maps to PersonalInfo.MailingAddress and is guarded the same way
                ' as LEGALADDRESS.
                Case "MAILINGADDRESS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.MailingAddress, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then

                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.MailingAddress = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' BILLINGADDRESS maps to PersonalInfo.BillingAddress. It is read freely and
                ' written only with EditClient, followed by a log entry.
                Case "BILLINGADDRESS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.BillingAddress, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then

                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.BillingAddress = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' BANK reads and writes PersonalInfo.Bank, stored as received without validation.
                Case "BANK"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Bank, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Bank = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' BIK maps to the PersonalInfo member of the same name. The value is stored as
                ' received, with no format check.
                Case "BIK"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.BIK, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.BIK = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' BORNDATE is the only PersonalInfo item here that goes through date parsing and
                ' then truncates the result.
                Case "BORNDATE"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.BornDate, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                ' As with TempDateTime, the parsed date comes back through the
                                ' second argument, here BornDate itself. If parsing fails,
                                ' Bad_Date is sent and nothing is logged.
                                If GetDateFromWEBformat(Value.Item("value"), Usr.PersonalInfo.BornDate) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    ' Drops the time of day, so a parse that yields 14:30 on a
                                    ' given day is stored as midnight of that day.
                                    Usr.PersonalInfo.BornDate = Usr.PersonalInfo.BornDate.Date
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' BORNIN maps to PersonalInfo.BornIn and stores the text as received.
                Case "BORNIN"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.BornIn, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.BornIn = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' COMMENTS through COMMENTS4 map to Comments, Comments2, Comments3 and Comments4
                ' with identical handling; only the PersonalInfo member differs.
                Case "COMMENTS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Comments, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Comments = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' COMMENTS2 targets Comments2, with the same EditClient guard and ClientEdited log
                ' as COMMENTS.
                Case "COMMENTS2"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Comments2, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Comments2 = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' COMMENTS3 targets Comments3 and follows the COMMENTS pattern.
                Case "COMMENTS3"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Comments3, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Comments3 = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' COMMENTS4 targets Comments4 and follows the COMMENTS pattern.
                Case "COMMENTS4"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Comments4, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Comments4 = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' COMPANY maps to PersonalInfo.Company and accepts any value once EditClient is
                ' held.
                Case "COMPANY"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Company, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Company = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' CONTACTPERSON maps to PersonalInfo.ContactPerson and stores the value as
                ' received.
                Case "CONTACTPERSON"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.ContactPerson, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.ContactPerson = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' CONTRACT is one of the two items, with VAT, whose writes must pass IsNumeric.
                Case "CONTRACT"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Contract, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then

                                ' A value such as "42" passes. Text such as "abc" is answered with
                                ' Bad_Number, and Contract and the action log are left untouched.
                                If IsNumeric(Value.Item("value")) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Usr.PersonalInfo.Contract = Value.Item("value")
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' NAME maps to PersonalInfo.Name.
                Case "NAME"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Name, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Name = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' SURNAME maps to PersonalInfo.SecondName, so the path segment and the member name
                ' differ.
                Case "SURNAME"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.SecondName, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.SecondName = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' MIDDLENAME maps to PersonalInfo.ThirdName.
                Case "MIDDLENAME"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.ThirdName, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.ThirdName = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' HOMETEL maps to PersonalInfo.HomeTel and stores any value, with no phone format
                ' check.
                Case "HOMETEL"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.HomeTel, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.HomeTel = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' ICQ maps to the PersonalInfo member of the same name. A write needs EditClient
                ' and is logged.
                Case "ICQ"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.ICQ, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.ICQ = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' INFORMATION maps to PersonalInfo.Inform, and INFORMATION2 below maps to Inform2.
                Case "INFORMATION"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Inform, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Inform = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' INFORMATION2 follows INFORMATION, targeting Inform2.
                Case "INFORMATION2"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Inform2, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Inform2 = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' INN maps to the PersonalInfo member of the same name and stores the value as
                ' received.
                Case "INN"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.INN, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.INN = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' VAT writes must pass IsNumeric; a failing value gets Bad_Number and changes
                ' nothing.
                Case "VAT"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.VAT, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                If IsNumeric(Value.Item("value")) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    Usr.PersonalInfo.VAT = Value.Item("value")
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' USEBASEVAT writes must pass an IsBoolean test rather than a numeric one.
                Case "USEBASEVAT"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.UseBaseVAT, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                ' CStr turns the value into text before IsBoolean decides whether
                                ' it is accepted. A rejected value is answered with Bad_Number,
                                ' the same code the numeric checks use.
                                If CStr(Value.Item("value")).IsBoolean Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    ' The original object, not its CStr text, is what gets
                                    ' assigned to UseBaseVAT.
                                    Usr.PersonalInfo.UseBaseVAT = Value.Item("value")
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' KPP maps to the PersonalInfo member of the same name, with the usual EditClient
                ' guard.
                Case "KPP"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.KPP, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.KPP = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' Same read and EditClient-guarded write flow as the plain text items, keyed by
                ' this segment.
                Case "KS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.KS, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.KS = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' MAIL maps to PersonalInfo.Mail and stores any value, with no address format
                ' check.
                Case "MAIL"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Mail, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Mail = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' MOBILETEL maps to PersonalInfo.MobileTel and is handled like HOMETEL.
                Case "MOBILETEL"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.MobileTel, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.MobileTel = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' OGRN maps to the PersonalInfo member of the same name and stores the value as
                ' received.
                Case "OGRN"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.OGRN, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.OGRN = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' PASSPORT can only be read. A cashier with EditClient gets ReadonlyErr, and one
                ' without it gets Permissoins, so the permission test comes first.
                Case "PASSPORT"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Passport, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' PASSPORTFROM maps to PersonalInfo.PassportVidan.
                Case "PASSPORTFROM"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.PassportVidan, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.PassportVidan = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' PASSPORTDATE parses like BORNDATE but keeps any time of day the parse yields.
                ' The OK reply follows a successful parse.
                Case "PASSPORTDATE"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.PassportDate, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                ' The parsed date comes back through PassportDate itself, as in
                                ' BORNDATE. Bad_Date is sent when the text cannot be parsed.
                                If GetDateFromWEBformat(Value.Item("value"), Usr.PersonalInfo.PassportDate) Then
                                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                Else
                                    SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Date, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                                End If
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' PASSPORTCODE maps to PersonalInfo.PassportCode and stores the value as received.
                Case "PASSPORTCODE"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.PassportCode, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.PassportCode = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' PASSPORTSERIA maps to PersonalInfo.PassportSeria.
                Case "PASSPORTSERIA"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.PassportSeria, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.PassportSeria = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' PASSPORTNUMBER maps to PersonalInfo.PassportNumber. Unlike PASSPORT, it is
                ' writable when EditClient is held.
                Case "PASSPORTNUMBER"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.PassportNumber, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.PassportNumber = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' PRINCIPAL maps to PersonalInfo.Principal, with the usual EditClient guard and
                ' log.
                Case "PRINCIPAL"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Principal, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Principal = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' Same read and EditClient-guarded write flow as the plain text items, keyed by
                ' this segment.
                Case "RS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.RS, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.RS = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' Same read and EditClient-guarded write flow as the plain text items, keyed by
                ' this segment.
                Case "LS"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.LS, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.LS = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' SKYPE maps to PersonalInfo.Skype and is the last named item; anything else falls
                ' through below.
                Case "SKYPE"
                    If BasePathLevel - 1 <= CMD_Level Then
                        If IsNothing(Value) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.PersonalInfo.Skype, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            If CIND.CheckPermission(CashierPermission.EditClient) Then
                                SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                                Usr.PersonalInfo.Skype = Value.Item("value")
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                            Else
                                SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                            End If
                        End If
                    Else
                        GoTo Bad_Path
                    End If

                ' Any other segment after upper-casing, including an empty one, is answered with
                ' Bad_Path.
                Case Else
                    GoTo Bad_Path

            End Select
            ' Keeps a handled request from falling into the Bad_Path label below, which would send
            ' a second, error reply after the first.
            Exit Sub

' Bad_Path is reached only by GoTo, when a path is deeper than allowed or an item or FIELD
' sub-item is unknown. It sits inside the ShowPersonalInfo branch, so it is never reached without that
' permission.
Bad_Path:
            ' The detail text is fixed, so the caller learns which request failed only from the
            ' echoed path.
            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."c), "Unknown path!")

        Else
            ' As in the EditClient denials inside, the detail argument carries the cashier login.
            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
        End If
    End Sub

End Module
End Namespace
