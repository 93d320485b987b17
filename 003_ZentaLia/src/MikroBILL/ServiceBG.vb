' Dispatches a command from a connected PHP terminal: Path's first segment picks the command, a
' numeric second segment addresses a tariff, group, router, field, status, interface, service or
' client, and a third picks a property or action, while Value carries the payload under "value".
' Branches look up the terminal's cashier, check its permission flags and LinkedObjects, read or
' change the shared in-memory lists, and reply through SendToPHP or SendPHPerror with the dotted
' path echoed back. Writes set NeedToResend or NeedToSync flags, queue SQL through AddToSQLStack
' or fill other shared queues. The user-side listings and GETTOPONYMS set ClearAfterUS, which
' DISCONNECT consumes by calling CleanlUp.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports MikroBILL.Settings
Imports MySqlConnector
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class ServiceBG
    ''' <summary>
    ''' Value decides the mode of most branches: Nothing means a read or a full listing, while a
    ''' dictionary means a write, a search term or a lookup key. Path is the caller's own list and
    ''' is extended in place further down, so a caller that reuses the list after this call sees the
    ''' extra empty entries. Every reply is built by one of two routes: MakePHPanswer wrapped in
    ''' SendToPHP for results, or SendPHPerror with a PHP_State code for refusals.
    ''' </summary>
    Friend Sub ProcessPHPcommand(ByVal PHPterminl As Settings.ConnectedPHPTerminalInfo, ByVal Path As List(Of String), ByVal Value As Dictionary(Of String, Object), Optional PacketQuery As Boolean = False)
        Try
            ' While the ExitInitialized flag is set the request is dropped at once and the
            ' terminal gets no reply of any kind, not even an error.
            If ExitInitialized = True Then Exit Sub
            ' The socket is not used for sending in this method; it is only handed on to the
            ' PHP_Tariff_, PHP_Group_ and PHP_Client_ helpers together with the terminal itself.
            Dim CLSocket As TcpClient = PHPterminl.Tclient
            Dim vrVALUE As Dictionary(Of String, Object) = Value
            ' PositionId records how many path segments the current branch has consumed. It stays
            ' 0 for the top-level commands and is set to 2 by the branches that take an object ID
            ' and a property name.
            Dim PositionId As Integer = 0
            ' PathCount is captured before Path is padded, so the length checks below see only the
            ' segments the caller really sent. Example: "tariff.5.name" gives PathCount 3; inside
            ' TARIFF PositionId is 2 and 3 - 1 > 2 is false, so it passes, while "tariff.5.name.x"
            ' gives 4 - 1 > 2 and goes to InvalidPath.
            Dim PathCount As Integer = Path.Count
            ' A non-Nothing Value must contain the key "value"; a dictionary holding only other
            ' keys is refused here with Value_Not_Set. Because of this check, every later
            ' Value("value") read on a non-Nothing Value finds the key, and the branches only need
            ' to test Value for Nothing.
            If Not IsNothing(vrVALUE) = True Then
                If vrVALUE.ContainsKey("value") = False Then
                    SendToPHP(PHPterminl, MakePHPanswer("Value not set!", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.Value_Not_Set))
                    Exit Sub
                End If
            End If
            ' Seven empty strings are appended so that Path(1), Path(2) and deeper indexes can be
            ' read without a range check. A missing segment therefore reads as "", which fails
            ' IsNumeric or falls into Case Else. The echoed path is built by joining with dots and
            ' trimming trailing dots, which removes the marks the empty padding leaves behind, so
            ' "tariff.5.name" is echoed unchanged.
            Path.AddRange(New String() {"", "", "", "", "", "", ""})
            ' The command name is matched in upper case, so "getClients" and "GETCLIENTS" reach
            ' the same branch.
            Select Case Path(0).ToUpper
                Case "GETCLIENTS"
                    ' With PositionId still 0 this accepts only a one-segment path;
                    ' "getclients.extra" has PathCount 2, and 2 - 1 > 0 sends it to InvalidPath.
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    ' Every cashier-bound branch depends on this lookup by the terminal's
                    ' ParentCashierGUID; when it returns Nothing the branch is skipped without
                    ' sending any reply to the terminal.
                    Dim phpTarif As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpTarif) = True Then
                        Dim USRliST As New Text.StringBuilder
                        ' With no search term the listing covers both active users and
                        ' RemovedUsers, so removed clients appear in the result too.
                        If IsNothing(Value) = True Then
                            USRliST.Append("[")
                            Dim USRliSTr As New List(Of User)
                            ' Both collections are copied into a local list before the loop; this
                            ' copy is taken without the SyncLock used by the search branch below.
                            USRliSTr.AddRange(UsersArray)
                            USRliSTr.AddRange(RemovedUsers)
                            ' The loop walks from the last index down to 0, so the ShortGUIDs come
                            ' out in the reverse of their order in the combined list, active
                            ' users' entries after the removed ones'.
                            For i = USRliSTr.Count - 1 To 0 Step -1
                                Dim U As User = USRliSTr(i)
                                ' A user is visible to the cashier when either its tariff GUID or
                                ' its group GUID appears in the cashier's LinkedObjects; one match
                                ' is enough.
                                If phpTarif.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or phpTarif.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                    USRliST.Append($"{U.Autorize.ShortGUID},")
                                End If
                            Next
                            USRliSTr.Clear()
                            USRliSTr = Nothing
                            ' Each entry is written with a trailing comma, and this removes the
                            ' last one. An empty result is just "[" of length 1, so it is left
                            ' alone and becomes "[]"; "[7," has length 3 and becomes "[7" before
                            ' the closing bracket.
                            If USRliST.Length > 2 Then USRliST.Length -= 1
                            USRliST.Append("]")
                            SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            ' Whatever type the JSON value had, it is converted to a String here,
                            ' so a numeric search term becomes its text form.
                            Dim FindBy As String = Value("value")
                            ' A star at either end selects substring search over many fields; a
                            ' term with no star at either end is treated as an exact key and goes
                            ' through FindUSRindex2 instead.
                            If FindBy.StartsWith("*") = True Or FindBy.EndsWith("*") = True Then 'Fast search
                                USRliST.Append("[")
                                Dim myusrs_array_All As New List(Of User)
                                ' The active list is copied under a lock on UsersArray so the scan
                                ' works on a stable snapshot; RemovedUsers is not included, so the
                                ' star search only finds active clients.
                                SyncLock UsersArray
                                    myusrs_array_All.AddRange(UsersArray)
                                End SyncLock
                                ' All leading and trailing stars are removed and the rest
                                ' upper-cased. Example: "*ab*" becomes "AB", which then matches
                                ' the upper-case name fields and the upper-cased mail, MAC and
                                ' comment fields below.
                                FindBy = FindBy.TrimStart("*").TrimEnd("*").ToUpper
                                For i = myusrs_array_All.Count - 1 To 0 Step -1
                                    Dim U As User = myusrs_array_All(i)
                                    If phpTarif.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or phpTarif.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                        ' Every IP/MAC node of the user is tested: its IP text,
                                        ' its MAC in upper case and its extra login. Each matching
                                        ' node appends the ShortGUID again, and the field test
                                        ' below can add it once more, so the result may list the
                                        ' same client several times.
                                        For N = 0 To U.Autorize.IP_MAC.Count - 1
                                            Dim nodee As IP_MAC_Info = U.Autorize.IP_MAC(N)
                                            If nodee.IP.Contains(FindBy) = True Or nodee.MAC.ToUpper.Contains(FindBy) = True Or
                                                nodee.AdditionalCrendential.LoginUP.Contains(FindBy) = True Then
                                                USRliST.Append($"{U.Autorize.ShortGUID},")
                                            End If
                                        Next
                                        ' Fields named with UP and the ones passed through ToUpper
                                        ' are compared case-insensitively with the upper-cased
                                        ' term; IP, phone, contract, LS, RS and INN are compared
                                        ' as stored, which only matters when they contain letters.
                                        If U.Autorize.ClientUP.Contains(FindBy) = True Or U.Autorize.LoginUP.Contains(FindBy) = True Or U.PersonalInfo.FIO_UP.Contains(FindBy) = True Or U.PersonalInfo.Mail.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.MobileTel.Contains(FindBy) = True Or U.Billing.Tarif.NameUP.Contains(FindBy) = True Or U.Billing.Group.NameUP.Contains(FindBy) = True Or U.PersonalInfo.Contract.Contains(FindBy) = True Or U.PersonalInfo.Address_UP.Contains(FindBy) = True Or U.PersonalInfo.Address2_UP.Contains(FindBy) = True Or U.PersonalInfo.Comments.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments2.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments3.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments4.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Company.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Principal.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.LegalAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.MailingAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.BillingAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.LS.Contains(FindBy) = True Or U.PersonalInfo.RS.Contains(FindBy) = True Or U.PersonalInfo.INN.Contains(FindBy) = True Then
                                            USRliST.Append($"{U.Autorize.ShortGUID},")
                                        Else
                                            ' Custom fields are searched only when none of the
                                            ' fixed fields matched, so this loop adds the
                                            ' ShortGUID at most once per user.
                                            For N = U.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                                Dim F As User.PersonalInfo2.FieldsAndValues = U.PersonalInfo.Fields(N)
                                                ' Only list, MAC, numeric and text fields take part;
                                                ' their value is turned to text and upper-cased
                                                ' before the substring test.
                                                If F.FieldType = FieldTypeInfo.ListValue Or F.FieldType = FieldTypeInfo.MAC_Address Or F.FieldType = FieldTypeInfo.NumValue Or F.FieldType = FieldTypeInfo.TextValue Then
                                                    If F.FieldValue.ToString.ToUpper.Contains(FindBy) = True Then
                                                        USRliST.Append($"{U.Autorize.ShortGUID},")
                                                        ' Exit For stops at the first matching custom field
                                                        ' so one user contributes one entry from this loop.
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                                If USRliST.Length > 3 Then USRliST.Remove(USRliST.Length - 1, 1)
                                USRliST.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                myusrs_array_All.Clear()
                                myusrs_array_All = Nothing
                            Else
                                ' Without stars the term is passed as a single key to
                                ' FindUSRindex2, and the answer is a one-element array built
                                ' directly with its brackets.
                                Dim U As User = FindUSRindex2(FindBy)
                                If Not IsNothing(U) = True Then
                                    ' A found client that is not linked to this cashier gets the
                                    ' same "Client not found!" reply as a missing one, so the
                                    ' caller cannot tell the two cases apart.
                                    If phpTarif.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or phpTarif.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                        USRliST.Append($"[{U.Autorize.ShortGUID}]")
                                        SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                End If
                            End If
                        End If
                        ' The builder is local, so clearing and dropping it here only releases the
                        ' text; it is not shared with other calls.
                        USRliST.Clear()
                        USRliST = Nothing
                    End If
                ' This and the other FORUSERSIDE listings return descriptive strings from the
                ' GetXStringForUserSide helpers instead of bare GUIDs, and each of them sets
                ' ClearAfterUS at the end.
                Case "GETCLIENTSFORUSERSIDE"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim USRliST As New Text.StringBuilder
                        USRliST.Append("[")
                        Dim USERSearchID As Long = -1
                        If Not IsNothing(Value) = True Then
                            ' Only a numeric value selects a single client. A missing, non-numeric
                            ' or negative value leaves USERSearchID at -1 or below zero, and the
                            ' branch returns the whole linked list; "abc" and "-3" both produce
                            ' the full list.
                            If IsNumeric(Value("value")) = True Then USERSearchID = Value("value")
                        End If
                        If Not USERSearchID < 0 Then
                            Dim U As User = FindUSRindexFromShortGUID(USERSearchID)
                            If Not IsNothing(U) = True Then
                                If phpCASHIER.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or phpCASHIER.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                    ' A description of 10 characters or fewer is left out of the
                                    ' array, so a client whose helper string is that short does
                                    ' not appear at all.
                                    Dim userStr As String = GetUserStringForUserSide(U)
                                    If userStr.Length > 10 Then
                                        USRliST.Append($"{userStr},")
                                    End If
                                End If
                            End If
                        Else
                            ' The full listing copies only UsersArray, without a lock and without
                            ' RemovedUsers, unlike the plain GETCLIENTS listing that also includes
                            ' removed users.
                            Dim myusrs_array_All As New List(Of User)
                            myusrs_array_All.AddRange(UsersArray)
                            For i = myusrs_array_All.Count - 1 To 0 Step -1
                                Dim U As User = myusrs_array_All(i)
                                If phpCASHIER.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or phpCASHIER.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                    Dim userStr As String = GetUserStringForUserSide(U)
                                    If userStr.Length > 10 Then
                                        USRliST.Append($"{userStr},")
                                    End If
                                End If
                            Next
                            myusrs_array_All.Clear()
                            myusrs_array_All = Nothing
                        End If
                        If USRliST.Length > 2 Then USRliST.Length -= 1
                        USRliST.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        USRliST.Clear()
                        USRliST = Nothing
                        ' Setting ClearAfterUS asks DISCONNECT to call CleanlUp once when this
                        ' terminal closes, after the large string built here has been sent.
                        ClearAfterUS = True
                    End If
                ' Tariff descriptions follow the same numeric-or-all rule, and both the single
                ' lookup and the full loop keep only tariffs whose GUID is in the cashier's
                ' LinkedObjects.
                Case "GETTARIFFSFORUSERSIDE"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim Tariffslst As New Text.StringBuilder
                        Tariffslst.Append("[")
                        Dim tarifToSearchID As Long = -1
                        If Not IsNothing(Value) = True Then
                            If IsNumeric(Value("value")) = True Then tarifToSearchID = Value("value")
                        End If
                        If Not tarifToSearchID < 0 Then
                            ' The numeric value is used as a tariff GUID; an unknown GUID leaves
                            ' the array empty and the reply is "[]" with GoodAction, not a
                            ' not-found error.
                            Dim T As TarifInfo = FindTarifIndexFromGUID(tarifToSearchID)
                            If Not IsNothing(T) = True Then
                                If phpCASHIER.LinkedObjects.IndexOf(T.GUID) >= 0 Then
                                    Dim userStr As String = GetTariffStringForUserSide(T)
                                    If userStr.Length > 10 Then
                                        Tariffslst.Append($"{userStr},")
                                    End If
                                End If
                            End If
                        Else
                            ' MyParams.Tarifs is read in reverse order and Nothing entries are
                            ' skipped before their GUID is checked against LinkedObjects.
                            For ttt = MyParams.Tarifs.Count - 1 To 0 Step -1
                                Dim T As TarifInfo = MyParams.Tarifs(ttt)
                                If Not IsNothing(T) = True Then
                                    If phpCASHIER.LinkedObjects.IndexOf(T.GUID) >= 0 Then
                                        Dim userStr As String = GetTariffStringForUserSide(T)
                                        If userStr.Length > 10 Then
                                            Tariffslst.Append($"{userStr},")
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        If Tariffslst.Length > 2 Then Tariffslst.Length -= 1
                        Tariffslst.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Tariffslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Tariffslst.Clear()
                        Tariffslst = Nothing
                        ClearAfterUS = True
                    End If
                ' Groups use the same scheme as tariffs: a numeric value selects one group by
                ' GUID, anything else lists every linked group, and descriptions of 10 characters
                ' or fewer are dropped.
                Case "GETGROUPSFORUSERSIDE"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim Groupslst As New Text.StringBuilder
                        Groupslst.Append("[")
                        Dim GroupToSearchID As Long = -1
                        If Not IsNothing(Value) = True Then
                            If IsNumeric(Value("value")) = True Then GroupToSearchID = Value("value")
                        End If
                        If Not GroupToSearchID < 0 Then
                            Dim G As GroupInfo = FindGroupIndexFromGUID(GroupToSearchID)
                            If Not IsNothing(G) = True Then
                                If phpCASHIER.LinkedObjects.IndexOf(G.GUID) >= 0 Then
                                    Dim groupStr As String = GetGroupStringForUserSide(G)
                                    If groupStr.Length > 10 Then
                                        Groupslst.Append($"{groupStr},")
                                    End If
                                End If
                            End If
                        Else
                            For G_n = MyParams.Groups.Count - 1 To 0 Step -1
                                Dim G As GroupInfo = MyParams.Groups(G_n)
                                If Not IsNothing(G) = True Then
                                    If phpCASHIER.LinkedObjects.IndexOf(G.GUID) >= 0 Then
                                        Dim groupStr As String = GetGroupStringForUserSide(G)
                                        If groupStr.Length > 10 Then
                                            Groupslst.Append($"{groupStr},")
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        If Groupslst.Length > 2 Then Groupslst.Length -= 1
                        Groupslst.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Groupslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Groupslst.Clear()
                        Groupslst = Nothing
                        ClearAfterUS = True
                    End If
                ' Unlike tariffs and groups, services are not filtered by LinkedObjects; any
                ' cashier found for the terminal receives every service description, or the one
                ' whose GUID was given.
                Case "GETSERVICESFORUSERSIDE"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim servicelst As New Text.StringBuilder
                        servicelst.Append("[")
                        Dim serviceToSearchID As Long = -1
                        If Not IsNothing(Value) = True Then
                            If IsNumeric(Value("value")) = True Then serviceToSearchID = Value("value")
                        End If
                        If Not serviceToSearchID < 0 Then
                            Dim S As CustomServiceInfo = FindServiceIndexFromGUID(serviceToSearchID)
                            If Not IsNothing(S) = True Then
                                Dim services As String = GetServiceStringForUserSide(S)
                                If services.Length > 10 Then
                                    servicelst.Append($"{services},")
                                End If

                            End If
                        Else
                            For G_n = MyParams.ClientServices.Count - 1 To 0 Step -1
                                Dim S As CustomServiceInfo = MyParams.ClientServices(G_n)
                                If Not IsNothing(S) = True Then
                                    Dim services As String = GetServiceStringForUserSide(S)
                                    If services.Length > 10 Then
                                        servicelst.Append($"{services},")
                                    End If
                                End If
                            Next
                        End If
                        If servicelst.Length > 2 Then servicelst.Length -= 1
                        servicelst.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(servicelst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        servicelst.Clear()
                        servicelst = Nothing
                        ClearAfterUS = True
                    End If
                ' Statuses are listed the same way as services, with no LinkedObjects filter; a
                ' numeric value is looked up with FindStatus.
                Case "GETSTATUSESFORUSERSIDE"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim statuslst As New Text.StringBuilder
                        statuslst.Append("[")
                        Dim statusToSearchID As Long = -1
                        If Not IsNothing(Value) = True Then
                            If IsNumeric(Value("value")) = True Then statusToSearchID = Value("value")
                        End If
                        If Not statusToSearchID < 0 Then
                            Dim S As UsersStatusesInfo = FindStatus(statusToSearchID)
                            If Not IsNothing(S) = True Then
                                Dim statuses As String = GetStatusStringForUserSide(S)
                                If statuses.Length > 10 Then
                                    statuslst.Append($"{statuses},")
                                End If
                            End If
                        Else
                            For G_n = MyParams.UsersStatuses.Count - 1 To 0 Step -1
                                Dim S As UsersStatusesInfo = MyParams.UsersStatuses(G_n)
                                If Not IsNothing(S) = True Then
                                    Dim statuses As String = GetStatusStringForUserSide(S)
                                    If statuses.Length > 10 Then
                                        statuslst.Append($"{statuses},")
                                    End If
                                End If
                            Next
                        End If
                        If statuslst.Length > 2 Then statuslst.Length -= 1
                        statuslst.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(statuslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        statuslst.Clear()
                        statuslst = Nothing
                        ClearAfterUS = True
                    End If
                ' Fields follow the service and status scheme: a numeric value is looked up with
                ' FindFields, otherwise every non-Nothing entry of MyParams.FieldsList is
                ' described.
                Case "GETFIELDSFORUSERSIDE" 'used in modules
                    'http://localhost/MikroBILL.fdb.api?get.getfieldsforuserside
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim fieldlst As New Text.StringBuilder
                        fieldlst.Append("[")
                        Dim fieldToSearchID As Long = -1
                        If Not IsNothing(Value) = True Then
                            If IsNumeric(Value("value")) = True Then fieldToSearchID = Value("value")
                        End If
                        If Not fieldToSearchID < 0 Then
                            Dim F As Fields = FindFields(fieldToSearchID)
                            If Not IsNothing(F) = True Then
                                Dim field As String = GetFieldStringForUserSide(F)
                                If field.Length > 10 Then
                                    fieldlst.Append($"{field},")
                                End If

                            End If
                        Else
                            For G_n = MyParams.FieldsList.Count - 1 To 0 Step -1
                                Dim F As Fields = MyParams.FieldsList(G_n)
                                If Not IsNothing(F) = True Then
                                    Dim field As String = GetFieldStringForUserSide(F)
                                    If field.Length > 10 Then
                                        fieldlst.Append($"{field},")
                                    End If
                                End If
                            Next
                        End If
                        If fieldlst.Length > 2 Then fieldlst.Length -= 1
                        fieldlst.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(fieldlst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        fieldlst.Clear()
                        fieldlst = Nothing
                        ClearAfterUS = True
                    End If
                ' The plain listing commands from here on share one shape: a permission check,
                ' then either a bracketed list of all GUIDs when Value is Nothing, or a single
                ' GUID without brackets for a name lookup.
                Case "GETMONEYACCOUNTS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.MoneyAccounts) = True Then
                            Dim moneyAccountList As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                moneyAccountList.Append("[")
                                For G_n = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                                    Dim MA As MoneyAccountInfo = MyParams.MoneyAccounts(G_n)
                                    moneyAccountList.Append($"{MA.GUID},")
                                Next
                                If moneyAccountList.Length > 2 Then moneyAccountList.Length -= 1
                                moneyAccountList.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(moneyAccountList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                ' The value is passed to FindMoneyAccountFromName as the key, and
                                ' a hit is answered with the bare GUID, not a one-element array.
                                Dim MA As MoneyAccountInfo = FindMoneyAccountFromName(Value("value"))
                                If Not IsNothing(MA) = True Then
                                    moneyAccountList.Append($"{MA.GUID}")
                                    SendToPHP(PHPterminl, MakePHPanswer(moneyAccountList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                End If
                            End If
                            moneyAccountList.Clear()
                            moneyAccountList = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Scripts require the Administration permission; without it the reply is a
                ' Permissoins error carrying the cashier's login.
                Case "GETSCRIPTS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.Administration) = True Then
                            Dim scriptList As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                scriptList.Append("[")
                                For G_n = MyParams.ScriptsList.Count - 1 To 0 Step -1
                                    Dim SC As ScriptInfo = MyParams.ScriptsList(G_n)
                                    scriptList.Append($"{SC.GUID},")
                                Next
                                If scriptList.Length > 2 Then scriptList.Length -= 1
                                scriptList.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(scriptList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim SC As ScriptInfo = FindScriptFromName2(Value("value"))
                                If Not IsNothing(SC) = True Then
                                    scriptList.Append($"{SC.GUID}")
                                    SendToPHP(PHPterminl, MakePHPanswer(scriptList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Script not found!")
                                End If
                            End If
                            scriptList.Clear()
                            scriptList = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Telnet connections also require the Administration permission, and a value is
                ' matched through FindTelnetIndexFromName.
                Case "GETTELNETS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.Administration) = True Then
                            Dim telnetsList As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                telnetsList.Append("[")
                                For G_n = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                    Dim tnt As TelnetConnectionInfo = MyParams.MyTelnetConnections(G_n)
                                    telnetsList.Append($"{tnt.GUID},")
                                Next
                                If telnetsList.Length > 2 Then telnetsList.Length -= 1
                                telnetsList.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(telnetsList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim tnt As TelnetConnectionInfo = FindTelnetIndexFromName(Value("value"))
                                If Not IsNothing(tnt) = True Then
                                    telnetsList.Append($"{tnt.GUID}")
                                    SendToPHP(PHPterminl, MakePHPanswer(telnetsList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Script not found!")
                                End If
                            End If
                            telnetsList.Clear()
                            telnetsList = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Tariff GUIDs require ProcessTarifs and, unlike scripts or telnets, are also
                ' filtered by the cashier's LinkedObjects in both the listing and the name lookup.
                Case "GETTARIFFS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                            Dim Tariffslst As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                Tariffslst.Append("[")
                                For ttt = MyParams.Tarifs.Count - 1 To 0 Step -1
                                    Dim T As TarifInfo = MyParams.Tarifs(ttt)
                                    If phpCASHIER.LinkedObjects.IndexOf(T.GUID) >= 0 Then
                                        Tariffslst.Append($"{T.GUID},")
                                    End If
                                Next
                                If Tariffslst.Length > 2 Then Tariffslst.Length -= 1
                                Tariffslst.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Tariffslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim T As TarifInfo = FindTarifIndex(Value("value"))
                                If Not IsNothing(T) = True Then
                                    ' A tariff that exists but is not linked gets the same
                                    ' Not_found reply as an unknown name.
                                    If phpCASHIER.LinkedObjects.IndexOf(T.GUID) >= 0 Then
                                        Tariffslst.Append($"{T.GUID}")
                                        SendToPHP(PHPterminl, MakePHPanswer(Tariffslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                End If
                            End If
                            Tariffslst.Clear()
                            Tariffslst = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Groups mirror the tariff listing, with ProcessGroups as the permission and the
                ' same LinkedObjects filter.
                Case "GETGROUPS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessGroups) = True Then
                            Dim Groupslst As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                Groupslst.Append("[")
                                For G_n = MyParams.Groups.Count - 1 To 0 Step -1
                                    Dim G As GroupInfo = MyParams.Groups(G_n)
                                    If phpCASHIER.LinkedObjects.IndexOf(G.GUID) >= 0 Then
                                        Groupslst.Append($"{G.GUID},")
                                    End If
                                Next
                                If Groupslst.Length > 2 Then Groupslst.Length -= 1
                                Groupslst.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Groupslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim G As GroupInfo = FindGroupIndex(Value("value"))
                                If Not IsNothing(G) = True Then
                                    If phpCASHIER.LinkedObjects.IndexOf(G.GUID) >= 0 Then
                                        Groupslst.Append($"{G.GUID}")
                                        SendToPHP(PHPterminl, MakePHPanswer(Groupslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                End If
                            End If
                            Groupslst.Clear()
                            Groupslst = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Field GUIDs are gated by the EditClient permission and are not filtered by
                ' LinkedObjects; a name goes through FindFields2.
                Case "GETFIELDS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.EditClient) = True Then
                            Dim fieldlst As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                fieldlst.Append("[")
                                For G_n = MyParams.FieldsList.Count - 1 To 0 Step -1
                                    Dim F As Fields = MyParams.FieldsList(G_n)
                                    fieldlst.Append($"{F.GUID},")
                                Next
                                If fieldlst.Length > 2 Then fieldlst.Length -= 1
                                fieldlst.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(fieldlst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim F As Fields = FindFields2(Value("value"))
                                If Not IsNothing(F) = True Then
                                    fieldlst.Append($"{F.GUID}")
                                    SendToPHP(PHPterminl, MakePHPanswer(fieldlst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Field not found!")
                                End If
                            End If
                            fieldlst.Clear()
                            fieldlst = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Status GUIDs are also gated by EditClient; a value is passed to FindStatus and
                ' answered with the bare GUID.
                Case "GETSTATUSES"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.EditClient) = True Then
                            Dim statuslst As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                statuslst.Append("[")
                                For G_n = MyParams.UsersStatuses.Count - 1 To 0 Step -1
                                    Dim S As UsersStatusesInfo = MyParams.UsersStatuses(G_n)
                                    statuslst.Append($"{S.GUID},")
                                Next
                                If statuslst.Length > 2 Then statuslst.Length -= 1
                                statuslst.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(statuslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim S As UsersStatusesInfo = FindStatus(Value("value"))
                                If Not IsNothing(S) = True Then
                                    statuslst.Append($"{S.GUID}")
                                    SendToPHP(PHPterminl, MakePHPanswer(statuslst.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Status not found!")
                                End If
                            End If
                            statuslst.Clear()
                            statuslst = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Interfaces are gated by the router permission. Without a value, an optional
                ' router GUID and interface name are read through CheckPHPkeys to narrow the list;
                ' with a value, a single interface is looked up.
                Case "GETINTERFACES"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                            If IsNothing(Value) = True Then
                                Dim INT_List As New Text.StringBuilder
                                ' oData supplies the defaults CheckPHPkeys works from: slot 0 is a
                                ' router GUID starting at -1 and slot 1 an interface name starting
                                ' empty.
                                Dim oData As Object() = {-1, ""}
                                If CheckPHPkeys(PHPterminl, 0, oData, vrVALUE) = True Then
                                    ' The name is upper-cased so it can be compared directly with
                                    ' InterfaceNameUP below.
                                    oData(1) = oData(1).ToString.ToUpper
                                    Dim Tiks As New List(Of Connection)
                                    ' A router GUID of 0 or less selects every router. A positive
                                    ' GUID selects one router; if none has that GUID the list
                                    ' stays empty and the reply is "[]" instead of an error.
                                    If oData(0) <= 0 Then
                                        For anyb = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                            Dim C As Connection = MyParams.ConnectParams(anyb)
                                            Tiks.Add(C)
                                        Next
                                    Else
                                        Dim nT As Connection = FindTikIndexFromGUID2(oData(0))
                                        If Not IsNothing(nT) = True Then
                                            Tiks.Add(nT)
                                        End If
                                    End If
                                    INT_List.Append("[")
                                    For Each nT As Connection In Tiks
                                        For ANSER_n = nT.InterfaceBallance.Count - 1 To 0 Step -1
                                            Dim IBalI As InterfaceBallanceInfo = nT.InterfaceBallance(ANSER_n)
                                            ' An empty name keeps every interface of the selected
                                            ' routers; otherwise only interfaces whose upper-case
                                            ' name equals it exactly are listed.
                                            If oData(1).ToString.Length = 0 Or IBalI.InterfaceNameUP = oData(1) Then INT_List.Append($"{IBalI.GUID},")
                                        Next
                                    Next
                                    If INT_List.Length > 2 Then INT_List.Length -= 1
                                    INT_List.Append("]")
                                    SendToPHP(PHPterminl, MakePHPanswer(INT_List.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                                End If
                                INT_List.Clear()
                                INT_List = Nothing
                            Else
                                ' With a value the lookup is done by FindBallancedInterfaceIndex2
                                ' and the GUID itself is sent as the answer, without brackets.
                                Dim findedINT As InterfaceBallanceInfo = FindBallancedInterfaceIndex2(Value("value"))
                                If Not IsNothing(findedINT) = True Then
                                    SendToPHP(PHPterminl, MakePHPanswer(findedINT.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                                End If
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Both command names reach the same code and need the router permission.
                Case "GETMIKROTIKS", "GETROUTERS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                            Dim mikrotikList As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                mikrotikList.Append("[")
                                For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    Dim crr As Connection = MyParams.ConnectParams(i)
                                    ' Here the comma is added only while i > 0, so the last item
                                    ' written (index 0) has none; an empty collection yields "[]"
                                    ' and no trimming is needed.
                                    mikrotikList.Append($"{crr.GUID}{If(i > 0, ",", "")}")
                                Next
                                mikrotikList.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(mikrotikList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                ' The value is split on colons into host and optional port.
                                ' Example: "router1:8729" gives host "router1" and port 8729;
                                ' "router1" alone keeps the default 8728, and a non-numeric port
                                ' part is ignored.
                                Dim ROUTR_INFO As String() = Value("value").ToString.Split(":")
                                Dim host As String = ROUTR_INFO(0)
                                Dim httpPort As Integer = 8728
                                If ROUTR_INFO.Length > 1 Then
                                    If IsNumeric(ROUTR_INFO(1)) = True Then httpPort = ROUTR_INFO(1)
                                End If
                                ' FindTikIndex returns a position in MyParams.ConnectParams, with
                                ' -1 meaning no router has that host and port.
                                Dim mkID As Integer = FindTikIndex(host, httpPort)
                                Dim findedMikrotik As Connection = Nothing
                                If mkID > -1 Then findedMikrotik = MyParams.ConnectParams(mkID)
                                If Not IsNothing(findedMikrotik) = True Then
                                    mikrotikList.Append($"{findedMikrotik.GUID}")
                                    SendToPHP(PHPterminl, MakePHPanswer(mikrotikList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Router not found!")
                                End If
                            End If
                            mikrotikList.Clear()
                            mikrotikList = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' The new router is created from three positional values read by CheckPHPkeys:
                ' name, IP and port, with 8728 as the port default.
                Case "ADDROUTER"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim vrs As Object() = {"", "", 8728}
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                            If CheckPHPkeys(PHPterminl, 2, vrs, vrVALUE) = True Then
                                ' Uniqueness is by IP and port together, not by name: the same IP
                                ' on another port counts as a new router, while a second router
                                ' with an existing IP and port gets Already_processed.
                                Dim E_ID As Integer = FindTikIndex(vrs(1), vrs(2))
                                If E_ID < 0 Then
                                    Dim newRouter As New Connection
                                    newRouter.ConnectionName = vrs(0)
                                    newRouter.IP = vrs(1)
                                    newRouter.Port = vrs(2)
                                    ' The router is added to the shared list and the resend flag
                                    ' is raised so other code picks up the change; the reply
                                    ' carries the new router's GUID.
                                    MyParams.ConnectParams.Add(newRouter)
                                    NeedToResend_MikroTiks = True
                                    SendToPHP(PHPterminl, MakePHPanswer(newRouter.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    WriteActionLog(InitiatorAction.MikroTikAdd, InitiatorType.CashierAPI, phpCASHIER.GUID, newRouter.GUID)
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Already_processed, MyJoin(Path.ToArray, ".").TrimEnd("."), "Router already exist!")
                                End If
                            Else
                                SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' A new group needs a value, which becomes its name; the permission is
                ' ProcessGroups and the name must not already resolve through FindGroupIndex.
                Case "ADDGROUP"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessGroups) = True Then
                            If IsNothing(Value) = True Then
                                SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                            Else
                                If phpCASHIER.CheckPermission(CashierPermission.ProcessGroups) = False Then
                                    SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                                Else
                                    Dim rdsa As GroupInfo = FindGroupIndex(Value("value"))
                                    If IsNothing(rdsa) = True Then
                                        Dim newGroup As New GroupInfo
                                        newGroup.Name = Value("value")
                                        ' The group is added and NeedToResend_Groups raised;
                                        ' unlike ADDROUTER and ADDTARIFF the reply is "OK" rather
                                        ' than the new GUID.
                                        MyParams.Groups.Add(newGroup)
                                        NeedToResend_Groups = True
                                        SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        WriteActionLog(InitiatorAction.GroupAdd, InitiatorType.CashierAPI, phpCASHIER.GUID, newGroup.GUID, 0, Value("value"), newGroup.Name)
                                    Else
                                        SendPHPerror(PHPterminl, PHP_State.Already_processed, MyJoin(Path.ToArray, ".").TrimEnd("."), "Group already exist!")
                                    End If
                                End If
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                Case "ADDTARIFF"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        ' The twelve slots are read back by position: name, inbound and outbound
                        ' traffic cost, TopRx, TopTx, credit, default balance, default-balance
                        ' option, day cost, port pay, pay time and the day-or-month cost flag. The
                        ' typed literals set each slot's default.
                        Dim vrs As Object() = {"", 0.0, 0.0, 0L, 0L, 0.0, 0.0, 0, 0, 0, 0, 0}
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                            If CheckPHPkeys(PHPterminl, 1, vrs, vrVALUE) = True Then
                                ' A tariff whose name already resolves through FindTarifIndex is
                                ' refused with Already_processed before anything is created.
                                Dim E_ID As TarifInfo = FindTarifIndex(vrs(0))
                                If E_ID Is Nothing Then
                                    Dim newtarif As New TarifInfo
                                    ' The GUID is a 15-character string drawn from the digits 0 to
                                    ' 9 by GetRandomString; the integer literals become strings
                                    ' through the New String() array.
                                    newtarif.GUID = GetRandomString(15, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                    newtarif.Name = vrs(0)
                                    newtarif.TrafficCost = vrs(1)
                                    newtarif.TrafficCostOut = vrs(2)
                                    newtarif.TopRx = vrs(3)
                                    newtarif.TopTx = vrs(4)
                                    newtarif.Credit = vrs(5)
                                    newtarif.DefaultBallance = vrs(6)
                                    newtarif.DefaultBallanceOption = vrs(7)
                                    newtarif.DayCost = vrs(8)
                                    newtarif.PortPay = vrs(9)
                                    newtarif.PayTime = vrs(10)
                                    newtarif.DayOrMonthCost = vrs(11)
                                    MyParams.Tarifs.Add(newtarif)
                                    ' After the add, NeedToResend_Tarifs is raised and the new
                                    ' GUID is returned, then the action is logged against the
                                    ' cashier.
                                    NeedToResend_Tarifs = True
                                    SendToPHP(PHPterminl, MakePHPanswer(newtarif.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.CashierAPI, phpCASHIER.GUID, newtarif.GUID)
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Already_processed, MyJoin(Path.ToArray, ".").TrimEnd("."), "Tariff already exist!")
                                End If
                            Else
                                SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Returns the next free contract number from GetFirstFreeContract for the group
                ' given as value, or for 0 when no value is sent.
                Case "GETFIRSTFREECONTRACT"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    ' The group GUID is read before the cashier and permission checks, so a
                    ' non-numeric value fails here and lands in the general error handler.
                    Dim GroupGUID As Long = If(IsNothing(Value), 0, Value.Item("value"))
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.CreateClient) = True Then
                            SendToPHP(PHPterminl, MakePHPanswer(GetFirstFreeContract(True, GroupGUID), MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Read-only: answers with the GUID of the last tariff in MyParams.Tarifs; any
                ' value gets ReadonlyErr. With an empty tariff list the index -1 throws, and the
                ' handler at the end replies with "Unknown error".
                Case "GETARCHIVETARIFF"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                            If IsNothing(Value) = True Then
                                SendToPHP(PHPterminl, MakePHPanswer(MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                SendPHPerror(PHPterminl, PHP_State.ReadonlyErr, MyJoin(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' DHCP pool GUIDs need the Administration permission; a value is matched by
                ' FindDHCPPoolIndexFromName2.
                Case "GETIPPOOLS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.Administration) = True Then
                            Dim DHCPPoolList As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                DHCPPoolList.Append("[")
                                For PLLs = MyParams.DHCPPools.Count - 1 To 0 Step -1
                                    Dim DHCp As DHCPpool = MyParams.DHCPPools(PLLs)
                                    ' The comma is added only for indexes above 0, so the list
                                    ' closes correctly without trimming, and an empty pool list
                                    ' yields "[]".
                                    DHCPPoolList.Append($"{DHCp.GUID}{If(PLLs > 0, ",", "")}")
                                Next
                                DHCPPoolList.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(DHCPPoolList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim foundPool As DHCPpool = FindDHCPPoolIndexFromName2(Value("value"))
                                If Not IsNothing(foundPool) = True Then
                                    DHCPPoolList.Append($"{foundPool.GUID}")
                                    SendToPHP(PHPterminl, MakePHPanswer(DHCPPoolList.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "DHCP pool not found!")
                                End If
                            End If
                            DHCPPoolList.Clear()
                            DHCPPoolList = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' Either the EditClient or the CreateClient permission is enough. Slots 2 and 3
                ' hold a tariff GUID and a group GUID, defaulting to -1, which are resolved to
                ' objects before the call; slots 0 and 1 go to GetFirstFreeIP as given.
                Case "GETFIRSTFREEIP"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        Dim vrs As Object() = {-1, 0, -1, -1}
                        If phpCASHIER.CheckPermission(CashierPermission.EditClient) = True Or phpCASHIER.CheckPermission(CashierPermission.CreateClient) = True Then
                            If CheckPHPkeys(PHPterminl, 0, vrs, vrVALUE) = True Then
                                Dim POOL_Info As User = Nothing
                                Dim TrafInfo As TarifInfo = FindTarifIndexFromGUID(vrs(2))
                                Dim GrpInfo As GroupInfo = FindGroupIndexFromGUID(vrs(3))
                                SendToPHP(PHPterminl, MakePHPanswer(GetFirstFreeIP(True, vrs(0), vrs(1), Nothing, Nothing, GrpInfo, TrafInfo, False), MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' The keys are parsed before the cashier is looked up: mobile, message, send time
                ' defaulting to Now, flash flag, transliteration flag and messengers-only flag,
                ' read back by position.
                Case "SENDSMS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim vrs As Object() = {"", "", Now, False, False, False}
                    If CheckPHPkeys(PHPterminl, 2, vrs, vrVALUE) = True Then
                        Dim MOBILE As String = vrs(0)
                        Dim MESSAZ As String = vrs(1)
                        Dim SENDTIME As Date = vrs(2)
                        Dim FLASHsms As Boolean = vrs(3)
                        Dim withTranlityZZER As Boolean = vrs(4)
                        Dim sendOnlyWithMessangers As Boolean = vrs(5)
                        Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                        If Not IsNothing(phpCASHIER) = True Then
                            If phpCASHIER.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                                Dim U As User = FindUSRindex2(MOBILE)
                                ' The target is accepted when FindUSRindex2 finds a client for the
                                ' text, or when the text is numeric after trimming and removing
                                ' leading plus signs. Example: "+12345" becomes "12345" and
                                ' passes; "abc" with no matching client gets Not_found.
                                If Not IsNothing(U) = True Or IsNumeric(MOBILE.Trim.TrimStart("+")) = True Then
                                    ' Without activation the reply uses PHP_State.Activation and
                                    ' nothing is queued.
                                    If MyParams.Activation.NoProblem = True Then
                                        If withTranlityZZER = True Then
                                            MESSAZ = Translit(MESSAZ)
                                        End If
                                        ' For a found client the explicit number is passed as "",
                                        ' so the client object is the target; otherwise the raw
                                        ' MOBILE text is used. The message is only queued on
                                        ' MyParams.SMS_Stack, so "OK" means queued, not delivered.
                                        Dim sms As New SMS_SEND_INFO(0, MESSAZ, U, -1, If(IsNothing(U) = True, MOBILE, ""), True, SENDTIME, FLASHsms, -1, sendOnlyWithMessangers)
                                        MyParams.SMS_Stack.Add(sms)
                                        SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use SMS functions.", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found or bad mobile number!")
                                End If
                            Else
                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                            End If
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                    End If
                ' Tariff paths have the form tariff.<GUID>.<property>; a non-numeric second
                ' segment is refused with Bad_ID before any lookup.
                Case "TARIFF"
                    If IsNumeric(Path(1)) = True Then
                        Dim TarifItem As TarifInfo = FindTarifIndexFromGUID(Path(1))
                        If Not IsNothing(TarifItem) = True Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                ' A tariff not linked to the cashier jumps to the not-found label,
                                ' so it is reported exactly like a missing tariff.
                                If tr.LinkedObjects.IndexOf(TarifItem.GUID) < 0 Then
                                    GoTo SKIPgetTARIFFinfo
                                End If
                                ' From here the property sits in Path(2), so the direct cases
                                ' accept at most three segments, while the helpers below receive
                                ' PositionId 2 and check deeper segments themselves.
                                PositionId = 2
                                Select Case Path(2).ToUpper
                                    Case "NAME"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer(TarifItem.Name, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If tr.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                ' The action is logged before the assignment, so
                                                ' TarifItem.Name still holds the old name when it is
                                                ' passed alongside the new value.
                                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, tr.GUID, TarifItem.GUID, 0, Value("value"), TarifItem.Name)
                                                TarifItem.Name = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    Case "NOTE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer(TarifItem.Note, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If tr.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, tr.GUID, TarifItem.GUID, 0, Value("value"), TarifItem.Name)
                                                ' The note follows the same order: reply, log with
                                                ' the new value and the tariff's name, then assign.
                                                TarifItem.Note = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    ' Lists the clients on this tariff only; the full listing
                                    ' includes RemovedUsers, while the star search scans a locked
                                    ' snapshot of active users, as in the top-level GETCLIENTS.
                                    Case "GETCLIENTS"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                                            Dim USRliST As New Text.StringBuilder
                                            If IsNothing(Value) = True Then
                                                USRliST.Append("[")
                                                Dim USRliSTr As New List(Of User)
                                                USRliSTr.AddRange(UsersArray)
                                                USRliSTr.AddRange(RemovedUsers)
                                                For i = USRliSTr.Count - 1 To 0 Step -1
                                                    Dim U As User = USRliSTr(i)
                                                    ' Only users whose current tariff GUID equals this
                                                    ' tariff's pass, before the usual LinkedObjects
                                                    ' test.
                                                    If U.Billing.Tarif.GUID = TarifItem.GUID Then
                                                        If tr.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or tr.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                                            USRliST.Append($"{U.Autorize.ShortGUID},")
                                                        End If
                                                    End If
                                                Next
                                                USRliSTr.Clear()
                                                USRliSTr = Nothing
                                                If USRliST.Length > 2 Then USRliST.Length -= 1
                                                USRliST.Append("]")
                                                SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                Dim FindBy As String = Value("value")
                                                If FindBy.StartsWith("*") = True Or FindBy.EndsWith("*") = True Then 'Fast search
                                                    USRliST.Append("[")
                                                    Dim myusrs_array_All As New List(Of User)
                                                    SyncLock UsersArray
                                                        myusrs_array_All.AddRange(UsersArray)
                                                    End SyncLock
                                                    FindBy = FindBy.TrimStart("*").TrimEnd("*").ToUpper
                                                    For i = myusrs_array_All.Count - 1 To 0 Step -1
                                                        Dim U As User = myusrs_array_All(i)
                                                        If U.Billing.Tarif.GUID = TarifItem.GUID Then
                                                            If tr.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or tr.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                                                For N = 0 To U.Autorize.IP_MAC.Count - 1
                                                                    Dim nodee As IP_MAC_Info = U.Autorize.IP_MAC(N)
                                                                    If nodee.IP.Contains(FindBy) = True Or nodee.MAC.ToUpper.Contains(FindBy) = True Or
                                                                        nodee.AdditionalCrendential.LoginUP.Contains(FindBy) = True Then
                                                                        USRliST.Append($"{U.Autorize.ShortGUID},")
                                                                    End If
                                                                Next
                                                                If U.Autorize.ClientUP.Contains(FindBy) = True Or U.Autorize.LoginUP.Contains(FindBy) = True Or U.PersonalInfo.FIO_UP.Contains(FindBy) = True Or U.PersonalInfo.Mail.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.MobileTel.Contains(FindBy) = True Or U.Billing.Tarif.NameUP.Contains(FindBy) = True Or U.Billing.Group.NameUP.Contains(FindBy) = True Or U.PersonalInfo.Contract.Contains(FindBy) = True Or U.PersonalInfo.Address_UP.Contains(FindBy) = True Or U.PersonalInfo.Address2_UP.Contains(FindBy) = True Or U.PersonalInfo.Comments.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments2.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments3.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments4.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Company.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Principal.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.LegalAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.MailingAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.BillingAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.LS.Contains(FindBy) = True Or U.PersonalInfo.RS.Contains(FindBy) = True Or U.PersonalInfo.INN.Contains(FindBy) = True Then
                                                                    USRliST.Append($"{U.Autorize.ShortGUID},")
                                                                Else
                                                                    For N = U.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                                                        Dim F As User.PersonalInfo2.FieldsAndValues = U.PersonalInfo.Fields(N)
                                                                        If F.FieldType = FieldTypeInfo.ListValue Or F.FieldType = FieldTypeInfo.MAC_Address Or F.FieldType = FieldTypeInfo.NumValue Or F.FieldType = FieldTypeInfo.TextValue Then
                                                                            If F.FieldValue.ToString.ToUpper.Contains(FindBy) = True Then
                                                                                USRliST.Append($"{U.Autorize.ShortGUID},")
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    Next
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                    If USRliST.Length > 3 Then USRliST.Remove(USRliST.Length - 1, 1)
                                                    USRliST.Append("]")
                                                    SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    myusrs_array_All.Clear()
                                                    myusrs_array_All = Nothing
                                                Else
                                                    Dim U As User = FindUSRindex2(FindBy)
                                                    If Not IsNothing(U) = True Then
                                                        If tr.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or tr.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                                            USRliST.Append($"[{U.Autorize.ShortGUID}]")
                                                            SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        Else
                                                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                                        End If
                                                    Else
                                                        SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                                    End If
                                                End If
                                            End If
                                            USRliST.Clear()
                                            USRliST = Nothing
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    ' The reply is sent first, then the removal is logged. Every
                                    ' active and removed client on the tariff is then given the
                                    ' cashier as ChangeTariffInitiator and SetTarif("") before the
                                    ' tariff itself is dropped, so no client still points at it
                                    ' afterwards.
                                    Case "REMOVE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            WriteActionLog(InitiatorAction.TariffRemove, InitiatorType.CashierAPI, tr.GUID, TarifItem.GUID, 0, Value("value"), TarifItem.Name)
                                            For usri = UsersArray.Count - 1 To 0 Step -1
                                                Dim usr As User = UsersArray(usri)
                                                If usr.Billing.Tarif.GUID = TarifItem.GUID Then
                                                    usr.Billing.ChangeTariffInitiator = tr.GUID
                                                    usr.Billing.SetTarif("", False, False, False, False)
                                                End If
                                            Next
                                            For usri = RemovedUsers.Count - 1 To 0 Step -1
                                                If RemovedUsers(usri).Billing.Tarif.GUID = TarifItem.GUID Then
                                                    RemovedUsers(usri).Billing.ChangeTariffInitiator = tr.GUID
                                                    RemovedUsers(usri).Billing.SetTarif("", False, False, False, False)
                                                End If
                                            Next
                                            ' Two SQL statements are queued, not run here: one for
                                            ' the tariff row and one for the system_objects row
                                            ' with object_type 0, the GUID written into the text
                                            ' as a number.
                                            AddToSQLStack($"DELETE FROM `tarifs` WHERE `tarif_guid` = {TarifItem.GUID};")
                                            AddToSQLStack($"DELETE FROM `system_objects` WHERE `id` = {TarifItem.GUID} and `object_type` = 0;")
                                            MyParams.Tarifs.Remove(TarifItem)
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    ' The grouped property branches are delegated with PositionId
                                    ' 2 so each helper reads Path(3) onward and replies on its
                                    ' own.
                                    Case "TARIFFICATIONINFO"
                                        PHP_Tariff_TarifficationInfo(Path, PositionId, TarifItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "AUTOMATIZATIONINFO"
                                        PHP_Tariff_AutomatizationInfo(Path, PositionId, TarifItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "BILLINGINFO"
                                        PHP_Tariff_BillingInfo(Path, PositionId, TarifItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "LINKEDSERVICESINFO"
                                        PHP_Tariff_LinkedServicesInfo(Path, PositionId, TarifItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "OPTIONSINFO"
                                        PHP_Tariff_OptionsInfo(Path, PositionId, TarifItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "CHANGETARIFFCONDITIONSINFO"
                                        PHP_Tariff_ChangeTariffConditionsInfo(Path, PositionId, TarifItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)

                                    Case Else
                                        GoTo InvalidPath
                                End Select
                                ' Every sub-command that ends normally, reads included, marks the
                                ' tariff NeedToSync and raises NeedToResend_Tarifs; branches that
                                ' jump to InvalidPath skip both lines.
                                TarifItem.NeedToSync = True
                                NeedToResend_Tarifs = True
                            End If
                        Else
' Reached both when the GUID is unknown and, by GoTo, when the tariff is not linked, so both give
' the same reply.
SKIPgetTARIFFinfo:
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad tariff ID!")
                    End If
                ' Group paths follow the tariff pattern: numeric GUID, LinkedObjects check, then
                ' the property in Path(2).
                Case "GROUP"
                    If IsNumeric(Path(1)) = True Then
                        Dim GroupItem As GroupInfo = FindGroupIndexFromGUID(Path(1))
                        If Not IsNothing(GroupItem) = True Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                If tr.LinkedObjects.IndexOf(GroupItem.GUID) < 0 Then
                                    GoTo SKIPgetGROUPinfo
                                End If
                                PositionId = 2
                                Select Case Path(2).ToUpper
                                    Case "NAME"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer(GroupItem.Name, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If tr.CheckPermission(CashierPermission.ProcessGroups) = True Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                ' As with tariffs, the log entry is written while
                                                ' GroupItem.Name still holds the old name.
                                                WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, tr.GUID, GroupItem.GUID, 0, Value("value"), GroupItem.Name)
                                                GroupItem.Name = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    ' Lists clients whose group GUID equals this group, gated by
                                    ' ProcessGroups; the full listing includes RemovedUsers while
                                    ' the star search sees only active users.
                                    Case "GETCLIENTS"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.ProcessGroups) = True Then
                                            Dim USRliST As New Text.StringBuilder
                                            If IsNothing(Value) = True Then
                                                USRliST.Append("[")
                                                Dim USRliSTr As New List(Of User)
                                                USRliSTr.AddRange(UsersArray)
                                                USRliSTr.AddRange(RemovedUsers)
                                                For i = USRliSTr.Count - 1 To 0 Step -1
                                                    Dim U As User = USRliSTr(i)
                                                    If U.Billing.Group.GUID = GroupItem.GUID Then
                                                        If tr.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or tr.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                                            USRliST.Append($"{U.Autorize.ShortGUID},")
                                                        End If
                                                    End If
                                                Next
                                                USRliSTr.Clear()
                                                USRliSTr = Nothing
                                                If USRliST.Length > 2 Then USRliST.Length -= 1
                                                USRliST.Append("]")
                                                SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                Dim FindBy As String = Value("value")
                                                If FindBy.StartsWith("*") = True Or FindBy.EndsWith("*") = True Then 'Fast search
                                                    USRliST.Append("[")
                                                    Dim myusrs_array_All As New List(Of User)
                                                    SyncLock UsersArray
                                                        myusrs_array_All.AddRange(UsersArray)
                                                    End SyncLock
                                                    FindBy = FindBy.TrimStart("*").TrimEnd("*").ToUpper
                                                    For i = myusrs_array_All.Count - 1 To 0 Step -1
                                                        Dim U As User = myusrs_array_All(i)
                                                        If U.Billing.Group.GUID = GroupItem.GUID Then
                                                            If tr.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or tr.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                                                For N = 0 To U.Autorize.IP_MAC.Count - 1
                                                                    Dim nodee As IP_MAC_Info = U.Autorize.IP_MAC(N)
                                                                    If nodee.IP.Contains(FindBy) = True Or nodee.MAC.ToUpper.Contains(FindBy) = True Or
                                                                        nodee.AdditionalCrendential.LoginUP.Contains(FindBy) = True Then
                                                                        USRliST.Append($"{U.Autorize.ShortGUID},")
                                                                    End If
                                                                Next
                                                                If U.Autorize.ClientUP.Contains(FindBy) = True Or U.Autorize.LoginUP.Contains(FindBy) = True Or U.PersonalInfo.FIO_UP.Contains(FindBy) = True Or U.PersonalInfo.Mail.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.MobileTel.Contains(FindBy) = True Or U.Billing.Tarif.NameUP.Contains(FindBy) = True Or U.Billing.Group.NameUP.Contains(FindBy) = True Or U.PersonalInfo.Contract.Contains(FindBy) = True Or U.PersonalInfo.Address_UP.Contains(FindBy) = True Or U.PersonalInfo.Address2_UP.Contains(FindBy) = True Or U.PersonalInfo.Comments.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments2.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments3.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Comments4.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Company.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.Principal.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.LegalAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.MailingAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.BillingAddress.ToUpper.Contains(FindBy) = True Or U.PersonalInfo.LS.Contains(FindBy) = True Or U.PersonalInfo.RS.Contains(FindBy) = True Or U.PersonalInfo.INN.Contains(FindBy) = True Then
                                                                    USRliST.Append($"{U.Autorize.ShortGUID},")
                                                                Else
                                                                    For N = U.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                                                        Dim F As User.PersonalInfo2.FieldsAndValues = U.PersonalInfo.Fields(N)
                                                                        If F.FieldType = FieldTypeInfo.ListValue Or F.FieldType = FieldTypeInfo.MAC_Address Or F.FieldType = FieldTypeInfo.NumValue Or F.FieldType = FieldTypeInfo.TextValue Then
                                                                            If F.FieldValue.ToString.ToUpper.Contains(FindBy) = True Then
                                                                                USRliST.Append($"{U.Autorize.ShortGUID},")
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    Next
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                    If USRliST.Length > 3 Then USRliST.Remove(USRliST.Length - 1, 1)
                                                    USRliST.Append("]")
                                                    SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    myusrs_array_All.Clear()
                                                    myusrs_array_All = Nothing
                                                Else
                                                    Dim U As User = FindUSRindex2(FindBy)
                                                    If Not IsNothing(U) = True Then
                                                        If tr.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) >= 0 Or tr.LinkedObjects.IndexOf(U.Billing.Group.GUID) >= 0 Then
                                                            USRliST.Append($"[{U.Autorize.ShortGUID}]")
                                                            SendToPHP(PHPterminl, MakePHPanswer(USRliST.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        Else
                                                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                                        End If
                                                    Else
                                                        SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                                    End If
                                                End If
                                            End If
                                            USRliST.Clear()
                                            USRliST = Nothing
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    Case "REMOVE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.ProcessGroups) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            WriteActionLog(InitiatorAction.GroupRemove, InitiatorType.CashierAPI, tr.GUID, GroupItem.GUID, 0, Value("value"), GroupItem.Name)
                                            For usri = UsersArray.Count - 1 To 0 Step -1
                                                Dim usr As User = UsersArray(usri)
                                                If usr.Billing.Tarif.GUID = GroupItem.GUID Then
                                                    usr.Billing.ChangeTariffInitiator = tr.GUID
                                                    usr.Billing.SetTarif("", False, False, False, False)
                                                End If
                                            Next
                                            For usri = RemovedUsers.Count - 1 To 0 Step -1
                                                If RemovedUsers(usri).Billing.Tarif.GUID = GroupItem.GUID Then
                                                    RemovedUsers(usri).Billing.ChangeTariffInitiator = tr.GUID
                                                    RemovedUsers(usri).Billing.SetTarif("", False, False, False, False)
                                                End If
                                            Next
                                            AddToSQLStack($"DELETE FROM `groups` WHERE `tarif_guid` = {GroupItem.GUID};")
                                            AddToSQLStack($"DELETE FROM `system_objects` WHERE `id` = {GroupItem.GUID} and `object_type` = 1;")
                                            MyParams.Groups.Remove(GroupItem)
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    ' Automation and options of a group are handled by helpers
                                    ' that get the same path, PositionId 2 and terminal.
                                    Case "AUTOMATIZATIONINFO"
                                        PHP_Group_AutomatizationInfo(Path, PositionId, GroupItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "OPTIONSINFO"
                                        PHP_Group_OptionsInfo(Path, PositionId, GroupItem, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case Else
                                        GoTo InvalidPath
                                End Select
                            End If
                        Else
SKIPgetGROUPinfo:
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad group ID!")
                    End If
                ' Router paths skip the LinkedObjects test: any cashier found for the terminal can
                ' read a router's name, while renaming and removal need the router permission.
                Case "ROUTER"
                    If IsNumeric(Path(1)) = True Then
                        Dim rr As Connection = FindTikIndexFromGUID2(Path(1))
                        If Not IsNothing(rr) = True Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                PositionId = 2
                                Select Case Path(2).ToUpper
                                    Case "NAME"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer(rr.ConnectionName, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If tr.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                ' The log gets the new value and the old name before
                                                ' ConnectionName is overwritten.
                                                WriteActionLog(InitiatorAction.MikroTikEdit, InitiatorType.CashierAPI, tr.GUID, rr.GUID, 0, Value("value"), rr.ConnectionName)
                                                rr.ConnectionName = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    Case "REMOVE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                                            ' After the reply and the log entry, one SQL delete is
                                            ' queued for the system_objects row with object_type 2
                                            ' and the router is removed from
                                            ' MyParams.ConnectParams.
                                            SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            WriteActionLog(InitiatorAction.MikroTikRemove, InitiatorType.CashierAPI, tr.GUID, rr.GUID, 0, Value("value"), rr.ConnectionName)
                                            AddToSQLStack($"DELETE FROM `system_objects` WHERE `id` = {rr.GUID} and `object_type` = 2;")
                                            MyParams.ConnectParams.Remove(rr)
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    Case Else
                                        GoTo InvalidPath
                                End Select
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Router not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad router ID!")
                    End If
                ' Field paths accept only the NAME property; renaming a field requires the
                ' Administration permission.
                Case "FIELD"
                    If IsNumeric(Path(1)) = True Then
                        Dim FieldItem As Fields = FindFields(Path(1))
                        If Not IsNothing(FieldItem) = True Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                PositionId = 2
                                Select Case Path(2).ToUpper
                                    Case "NAME"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer(FieldItem.FieldName, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If tr.CheckPermission(CashierPermission.Administration) = True Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.FieldEdit, InitiatorType.CashierAPI, tr.GUID, FieldItem.GUID, 0, Value("value"), FieldItem.FieldName)
                                                FieldItem.FieldName = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    Case Else
                                        GoTo InvalidPath
                                End Select
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad group ID!")
                    End If
                ' Status paths accept only NAME; renaming a status is gated by the ProcessTarifs
                ' permission.
                Case "STATUS"
                    If IsNumeric(Path(1)) = True Then
                        Dim StatusItem As UsersStatusesInfo = FindStatus(Path(1))
                        If Not IsNothing(StatusItem) = True Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                PositionId = 2
                                Select Case Path(2).ToUpper
                                    Case "NAME"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer(StatusItem.StatusName, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If tr.CheckPermission(CashierPermission.ProcessTarifs) = True Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.StatusEdit, InitiatorType.CashierAPI, tr.GUID, StatusItem.GUID, 0, Value("value"), StatusItem.StatusName)
                                                StatusItem.StatusName = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    Case Else
                                        GoTo InvalidPath
                                End Select
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Status not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad status ID!")
                    End If
                ' Interface names are read-only: a read returns InterfaceName, any value gets
                ' ReadonlyErr.
                Case "LANINTERFACE"
                    If IsNumeric(Path(1)) = True Then
                        Dim nT As InterfaceBallanceInfo = FindBallancedInterfaceIndexFromGUID2(Path(1))
                        If Not IsNothing(nT) = True Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                PositionId = 2
                                Select Case Path(2).ToUpper
                                    Case "NAME"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            SendToPHP(PHPterminl, MakePHPanswer(nT.InterfaceName, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.ReadonlyErr, MyJoin(Path.ToArray, ".").TrimEnd("."))
                                        End If
                                    Case Else
                                        GoTo InvalidPath
                                End Select
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad interface ID!")
                    End If
                ' Services span four collections: client services, turbos, delayed pays and
                ' reservings. The listing emits each collection's GUIDs in reverse order, one
                ' collection after the other, and trims the final comma.
                Case "GETSERVICES"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.ProcessServices) = True Then
                            Dim SRVS As New Text.StringBuilder
                            If IsNothing(Value) = True Then
                                SRVS.Append("[")
                                For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                                    Dim fdf As CustomServiceInfo = MyParams.ClientServices(i)
                                    SRVS.Append($"{fdf.GUID},")
                                Next
                                For i = MyParams.Turbos.Count - 1 To 0 Step -1
                                    Dim fdf As TurboInfo = MyParams.Turbos(i)
                                    SRVS.Append($"{fdf.GUID},")
                                Next
                                For i = MyParams.DelayedPays.Count - 1 To 0 Step -1
                                    Dim fdf As DelayedFeeInfo = MyParams.DelayedPays(i)
                                    SRVS.Append($"{fdf.GUID},")
                                Next
                                For i = MyParams.Reservings.Count - 1 To 0 Step -1
                                    Dim fdf As ReservingInfo = MyParams.Reservings(i)
                                    SRVS.Append($"{fdf.GUID},")
                                Next
                                If SRVS.Length > 2 Then SRVS.Length -= 1
                                SRVS.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(SRVS.ToString, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                ' The search term is upper-cased in place inside the caller's
                                ' dictionary, then compared with NameUP or Name.ToUpper; the first
                                ' exact match across the four collections, in the same order as
                                ' the listing, is answered.
                                Value("value") = Value("value").ToString.ToUpper
                                For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                                    Dim fdf As CustomServiceInfo = MyParams.ClientServices(i)
                                    If fdf.NameUP = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(fdf.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        ' GoTo FoundedService jumps past the Not_found reply, so
                                        ' exactly one answer is sent whether or not a service
                                        ' matches.
                                        GoTo FoundedService
                                    End If
                                Next
                                For i = MyParams.Turbos.Count - 1 To 0 Step -1
                                    Dim fdf As TurboInfo = MyParams.Turbos(i)
                                    If fdf.Name.ToUpper = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(fdf.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        GoTo FoundedService
                                    End If
                                Next
                                For i = MyParams.DelayedPays.Count - 1 To 0 Step -1
                                    Dim fdf As DelayedFeeInfo = MyParams.DelayedPays(i)
                                    If fdf.NameUP = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(fdf.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        GoTo FoundedService
                                    End If
                                Next
                                For i = MyParams.Reservings.Count - 1 To 0 Step -1
                                    Dim fdf As ReservingInfo = MyParams.Reservings(i)
                                    If fdf.Name.ToUpper = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(fdf.GUID, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        GoTo FoundedService
                                    End If
                                Next
                                SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Service not found!")
' This label ends the name search; the four loops either jump here after replying or fall through
' after the Not_found reply.
FoundedService:
                            End If
                            SRVS.Clear()
                            SRVS = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                ' SERVICE holds whichever object the lookups find, typed as Object; SERVICE_ID
                ' starts at -1 and is set only when one of them succeeds.
                Case "SERVICE"
                    Dim SERVICE_ID As Long = -1
                    Dim SERVICE As Object
                    If IsNumeric(Path(1)) = True Then
                        ' The lookups run in a fixed order: client service, delayed pay, turbo,
                        ' reservation. If a GUID matched in more than one collection, the earlier
                        ' lookup wins.
                        SERVICE = FindServiceIndexFromGUID(Path(1))
                        If Not IsNothing(SERVICE) = True Then
                            SERVICE_ID = CType(SERVICE, CustomServiceInfo).GUID
                        Else
                            SERVICE = FindDelayedPayFromGUID(Path(1))
                            If Not IsNothing(SERVICE) = True Then
                                SERVICE_ID = CType(SERVICE, DelayedFeeInfo).GUID
                            Else
                                SERVICE = FindTurboFromGUID(Path(1))
                                If Not IsNothing(SERVICE) = True Then
                                    SERVICE_ID = CType(SERVICE, TurboInfo).GUID
                                Else
                                    SERVICE = FindReservationFromGUID(Path(1))
                                    If Not IsNothing(SERVICE) = True Then
                                        SERVICE_ID = CType(SERVICE, ReservingInfo).GUID
                                    End If
                                End If
                            End If
                        End If
                        ' When all four lookups miss, SERVICE_ID is still -1 and the request gets
                        ' "Service not found!".
                        If SERVICE_ID >= 0 Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                PositionId = 2
                                Select Case Path(2).ToUpper
                                    Case "NAME"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            ' The TypeOf chain selects the same type the lookup
                                            ' produced, so each read and write uses that type's
                                            ' own name or price field.
                                            If TypeOf (SERVICE) Is CustomServiceInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, CustomServiceInfo).Name, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf (SERVICE) Is DelayedFeeInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, DelayedFeeInfo).Name, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf (SERVICE) Is TurboInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, TurboInfo).Name, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf (SERVICE) Is ReservingInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, ReservingInfo).Name, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            End If
                                        Else
                                            ' Renaming needs EditServices; the reply goes out
                                            ' first, then the name is assigned, and USERname is
                                            ' read after the assignment, so the log gets the new
                                            ' name twice.
                                            If tr.CheckPermission(CashierPermission.EditServices) = True Then
                                                Dim USERname As String = ""
                                                If TypeOf (SERVICE) Is CustomServiceInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    CType(SERVICE, CustomServiceInfo).Name = Value("value")
                                                    USERname = CType(SERVICE, CustomServiceInfo).Name
                                                ElseIf TypeOf (SERVICE) Is DelayedFeeInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    CType(SERVICE, DelayedFeeInfo).Name = Value("value")
                                                    USERname = CType(SERVICE, DelayedFeeInfo).Name
                                                ElseIf TypeOf (SERVICE) Is TurboInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    CType(SERVICE, TurboInfo).Name = Value("value")
                                                    USERname = CType(SERVICE, TurboInfo).Name
                                                ElseIf TypeOf (SERVICE) Is ReservingInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    CType(SERVICE, ReservingInfo).Name = Value("value")
                                                    USERname = CType(SERVICE, ReservingInfo).Name
                                                End If
                                                WriteActionLog(InitiatorAction.ServiceEdit, InitiatorType.CashierAPI, tr.GUID, SERVICE_ID, 0, Value("value"), USERname)
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    ' The fee maps to PaySize for client services and
                                    ' reservations, DelayedFeeCost for delayed pays and TurboCost
                                    ' for turbos.
                                    Case "SUBSCRIPTIONFEE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = True Then
                                            If TypeOf (SERVICE) Is CustomServiceInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, CustomServiceInfo).PaySize, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf (SERVICE) Is DelayedFeeInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, DelayedFeeInfo).DelayedFeeCost, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf (SERVICE) Is TurboInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, TurboInfo).TurboCost, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf (SERVICE) Is ReservingInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(CType(SERVICE, ReservingInfo).PaySize, MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            End If
                                        Else
                                            If tr.CheckPermission(CashierPermission.EditServices) = True Then
                                                ' The value must pass IsNumeric before it is
                                                ' assigned through implicit conversion; otherwise
                                                ' the reply is Bad_Number and nothing changes.
                                                If IsNumeric(Value("value")) = True Then
                                                    Dim USERname As String = ""
                                                    If TypeOf (SERVICE) Is CustomServiceInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        CType(SERVICE, CustomServiceInfo).PaySize = Value("value")
                                                        USERname = CType(SERVICE, CustomServiceInfo).Name
                                                    ElseIf TypeOf (SERVICE) Is DelayedFeeInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        CType(SERVICE, DelayedFeeInfo).DelayedFeeCost = Value("value")
                                                        USERname = CType(SERVICE, DelayedFeeInfo).Name
                                                    ElseIf TypeOf (SERVICE) Is TurboInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        CType(SERVICE, TurboInfo).TurboCost = Value("value")
                                                        USERname = CType(SERVICE, TurboInfo).Name
                                                    ElseIf TypeOf (SERVICE) Is ReservingInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        CType(SERVICE, ReservingInfo).PaySize = Value("value")
                                                        USERname = CType(SERVICE, ReservingInfo).Name
                                                    End If
                                                    WriteActionLog(InitiatorAction.ServiceEdit, InitiatorType.CashierAPI, tr.GUID, SERVICE_ID, 0, Value("value"), USERname)
                                                Else
                                                    SendPHPerror(PHPterminl, PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."))
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        End If
                                    Case Else
                                        GoTo InvalidPath
                                End Select
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Service not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad service ID!")
                    End If
                Case "CLIENT"
                    ' Client paths take a numeric ShortGUID; the active list is searched first and
                    ' RemovedUsers second, so the sub-commands below also reach removed clients.
                    If IsNumeric(Path(1)) = True Then
                        Dim U As User = FindUSRindexFromShortGUID(Path(1))
                        If IsNothing(U) = True Then U = FindRemovedUSRindexFromShortGUID(Path(1))
                        PositionId = 2
                        If Not IsNothing(U) = True Then
                            Dim tr As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(tr) = True Then
                                ' A client is hidden from the cashier only when neither its group
                                ' nor its tariff is linked; one linked object is enough to
                                ' continue.
                                If tr.LinkedObjects.IndexOf(U.Billing.Group.GUID) < 0 And tr.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) < 0 Then
                                    GoTo SKIPgetCLIENTinfo
                                End If
                                Select Case Path(2).ToUpper
                                    Case "AUTORIZEINFO"
                                        ' The four info sections are delegated with PositionId 2,
                                        ' the client and the cashier; each helper handles its
                                        ' deeper segments and replies itself.
                                        PHP_Client_AutorizeInfo(Path, PositionId, U, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "BILLINGINFO"
                                        PHP_Client_BillingInfo(Path, PositionId, U, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "PERSONALDATAINFO"
                                        PHP_Client_PersonalDataInfo(Path, PositionId, U, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "STATUSINFO"
                                        PHP_Client_StatusInfo(Path, PositionId, U, SVCc, tr, CLSocket, Value, PHPterminl, PathCount, vrVALUE)
                                    Case "SENDSMS"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        ' The client form takes message, send time, flash,
                                        ' transliteration and messengers-only flag; the number is
                                        ' passed as "", so the client object is the target.
                                        Dim vrs As Object() = {"", Now, False, False, False}
                                        If CheckPHPkeys(PHPterminl, 1, vrs, vrVALUE) = True Then
                                            Dim MESSAZ As String = vrs(0)
                                            Dim SENDTIME As Date = vrs(1)
                                            Dim FLASHsms As Boolean = vrs(2)
                                            Dim withTranlityZZER As Boolean = vrs(3)
                                            Dim sendOnlyWithMessangers As Boolean = vrs(4)
                                            If tr.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                                                If MyParams.Activation.NoProblem = True Then
                                                    If withTranlityZZER = True Then
                                                        MESSAZ = Translit(MESSAZ)
                                                    End If
                                                    Dim sms As New SMS_SEND_INFO(0, MESSAZ, U, -1, "", True, SENDTIME, FLASHsms, -1, sendOnlyWithMessangers)
                                                    MyParams.SMS_Stack.Add(sms)
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                Else
                                                    SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use SMS functions.", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                                        End If
                                    Case "REMOVE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        ' Removal is reversible: the client moves from UsersArray
                                        ' to RemovedUsers, is taken out of search, queued on
                                        ' NeedToRemove_Users and stamped with RemovedDate. A
                                        ' removed trigger action is queued, and a linked master,
                                        ' if any, has CreateLinkedUser cleared.
                                        If tr.CheckPermission(CashierPermission.EditClient) = True Then
                                            If U.Billing.IsRemoved = False Then
                                                RemovedUsers.Add(U)
                                                UsersArray.Remove(U)
                                                DeInitDeletedSearchUser(U)
                                                NeedToRemove_Users.Add(U.Autorize.ShortGUID)
                                                U.Billing.RemovedDate = Now
                                                Dim sfsf As InitiatorType = InitiatorType.CashierAPI
                                                WriteActionLog(InitiatorAction.ClientRemove, sfsf, tr.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client)
                                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(U, Settings.TriggerAction.Removed))
                                                ' Only a positive MasterGUID is looked up; a master
                                                ' that no longer exists is skipped.
                                                If U.Billing.MasterGUID > 0 Then
                                                    Dim RemovedMaster As MasterInfo = FindMasterFromGUID(U.Billing.MasterGUID)
                                                    If Not IsNothing(RemovedMaster) = True Then
                                                        RemovedMaster.CreateLinkedUser = False
                                                    End If
                                                End If
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Other, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client already removed!")
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    ' Permanent deletion is allowed only for a client that is
                                    ' already removed; otherwise the reply asks the caller to
                                    ' remove it first.
                                    Case "DELETE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.EditClient) = True Then
                                            If U.Billing.IsRemoved = True Then
                                                Dim t As InitiatorType = InitiatorType.CashierAPI
                                                ' The log entry is written first, then the client is
                                                ' dropped from both lists, taken out of search,
                                                ' queued on NeedToRemove_Users and passed to InitFee
                                                ' with the same argument RESTORE uses.
                                                WriteActionLog(InitiatorAction.ClientPermanentlyDeleted, t, tr.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client)
                                                RemovedUsers.Remove(U)
                                                UsersArray.Remove(U)
                                                DeInitDeletedSearchUser(U)
                                                NeedToRemove_Users.Add(U.Autorize.ShortGUID)
                                                InitFee(U, 101)
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Other, MyJoin(Path.ToArray, ".").TrimEnd("."), "First you need to remove the client!")
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    ' Restoring is allowed only for a removed client;
                                    ' LastProcessSubscriptionFee is reset to Now and RemovedDate
                                    ' to Date.MaxValue before CleanUserAndAdd decides whether the
                                    ' client can rejoin.
                                    Case "RESTORE"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.EditClient) = True Then
                                            If U.Billing.IsRemoved = True Then
                                                Dim t As InitiatorType = InitiatorType.CashierAPI
                                                WriteActionLog(InitiatorAction.ClientRestored, t, tr.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client)
                                                U.Billing.LastProcessSubscriptionFee = Now
                                                U.Billing.RemovedDate = Date.MaxValue
                                                U.Billing.RemovedDate = Date.MaxValue
                                                Dim cAD As Boolean = CleanUserAndAdd(U)
                                                ' When CleanUserAndAdd accepts the client, it is
                                                ' initialised again, passed to InitFee, dropped from
                                                ' RemovedUsers and its row is queued for update to
                                                ' user_type 1.
                                                If cAD = True Then
                                                    InitUser(U)
                                                    InitFee(U, 101)
                                                    RemovedUsers.Remove(U)
                                                    AddToSQLStack($"UPDATE `users_list` SET `user_type` = 1 WHERE `shortguid` = {U.Autorize.ShortGUID};")
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                Else
                                                    SendPHPerror(PHPterminl, PHP_State.Other, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client with same params already exist!")
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Other, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client is not removed!")
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    ' Resets all of the client's traffic through ResetUserTraffic,
                                    ' recording the API cashier as initiator; no value is needed.
                                    Case "RESETTRAFFIC"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If tr.CheckPermission(CashierPermission.EditClient) = True Then
                                            ResetUserTraffic(U, ResetTrafficInfo.AllTraffic, InitiatorType.CashierAPI, tr.GUID)
                                            SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                        End If
                                    Case "SENDEMAIL"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        ' Slot 0 is the body passed to the Mail constructor and
                                        ' slot 1 the subject; the address comes from the client's
                                        ' own PersonalInfo.Mail.
                                        Dim vrs As Object() = {"", ""}
                                        If CheckPHPkeys(PHPterminl, 1, vrs, vrVALUE) = True Then
                                            If tr.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                                                If MyParams.Activation.NoProblem = True Then
                                                    Dim xMail As New Mail(U.PersonalInfo.Mail, vrs(0), U) With {.Subject = vrs(1), .Yell = False}
                                                    ' The mail is sent on a new thread and "OK" is
                                                    ' returned at once, so a later sending failure is
                                                    ' not reported to the terminal.
                                                    Dim newThreadForMAIL As New Thread(AddressOf xMail.SendMail)
                                                    newThreadForMAIL.Start()
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                Else
                                                    SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use email functions.", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                                        End If
                                    Case "SENDMESSAGETOMIKROAGENT"
                                        If PathCount - 1 > PositionId Then GoTo InvalidPath
                                        If IsNothing(Value) = False Then
                                            If tr.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                                                If MyParams.Activation.NoProblem = True Then
                                                    ' The value is passed to SendMessageToAgent as both
                                                    ' of its text arguments; a request without a value
                                                    ' gets Value_Not_Set.
                                                    SendMessageToAgent(U, Value("value"), Value("value"))
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                Else
                                                    SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use message functions.", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), tr.CashierLogin)
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Value_Not_Set, MyJoin(Path.ToArray, ".").TrimEnd("."))
                                        End If
                                    Case "GUID2"
                                        If IsNothing(Value) = True Then
                                            ' ShortGUID2 is read-only and is boxed to Object
                                            ' before it is passed to MakePHPanswer; any value gets
                                            ' ReadonlyErr.
                                            SendToPHP(PHPterminl, MakePHPanswer(CType(U.Autorize.ShortGUID2, Object), MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.ReadonlyErr, MyJoin(Path.ToArray, ".").TrimEnd("."))
                                        End If
                                    Case Else
                                        GoTo InvalidPath
                                End Select
                            End If
                        Else
SKIPgetCLIENTinfo:
                            SendPHPerror(PHPterminl, PHP_State.Not_found, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, MyJoin(Path.ToArray, ".").TrimEnd("."), "Bad client ID!")
                    End If
                ' Closes the terminal's TCP client and drops it from ConnectedPHPTerminals. If a
                ' listing set ClearAfterUS, the flag is reset before CleanlUp runs, so cleanup
                ' happens once per flagged session. Errors are only logged, and no reply is sent.
                Case "DISCONNECT"
                    Try
                        PHPterminl.Tclient.Close()
                        ConnectedPHPTerminals.Remove(PHPterminl)
                        If ClearAfterUS = True Then
                            ClearAfterUS = False
                            CleanlUp()
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Case "ADDCLIENT"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    Dim phpCASHIER As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(phpCASHIER) = True Then
                        If phpCASHIER.CheckPermission(CashierPermission.CreateClient) = True Then
                            ' Seven positional slots, all starting empty: client name, login,
                            ' password, IP, MAC, tariff name and group name.
                            Dim vrs As Object() = {"", "", "", "", "", "", ""}
                            If CheckPHPkeys(PHPterminl, 4, vrs, vrVALUE) = True Then
                                ' Conflicts are checked in order (name, login, IP, MAC, tariff,
                                ' group); the first failure replies Bad_Credentials and jumps to
                                ' ABORTadding, so only one error is sent.
                                Dim iuser As User = FindUSRindex(vrs(0))
                                If Not IsNothing(iuser) = True Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client with same name already exist!")
                                    GoTo ABORTadding
                                End If
                                iuser = FindUSRindex2(vrs(1))
                                If Not IsNothing(iuser) = True Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client with same login already exist!")
                                    GoTo ABORTadding
                                End If
                                ' The IP is converted and looked up even when empty, but And
                                ' evaluates both sides and the length test makes an empty IP count
                                ' as no conflict; the MAC check below works the same way.
                                Dim IPID As Integer = ConvertIPtoINT(vrs(3))
                                iuser = FindUserFromIP2(IPID, 0, Nothing, False)
                                If Not IsNothing(iuser) = True And vrs(3).ToString.Length > 0 Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client with same IP already exist!")
                                    GoTo ABORTadding
                                End If
                                If FindUSRindexFromMAC_old(vrs(4)) > -1 And vrs(4).ToString.Length > 0 Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client with same MAC already exist!")
                                    GoTo ABORTadding
                                End If
                                ' An empty tariff name is allowed and falls back to NullTarif. A
                                ' given name must resolve and be linked to the cashier; either
                                ' failure reports "Tariff not found!". The group below follows the
                                ' same rule with NullGroup.
                                Dim tarif As TarifInfo = FindTarifIndex(vrs(5))
                                If vrs(5).ToString.Length > 0 Then
                                    If IsNothing(tarif) = True Then
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                        GoTo ABORTadding
                                    Else
                                        If phpCASHIER.LinkedObjects.IndexOf(tarif.GUID) < 0 Then
                                            SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                            GoTo ABORTadding
                                        End If
                                    End If
                                End If
                                If IsNothing(tarif) = True Then tarif = NullTarif
                                Dim grp As GroupInfo = FindGroupIndex(vrs(6))
                                If vrs(6).ToString.Length > 0 Then
                                    If IsNothing(grp) = True Then
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                        GoTo ABORTadding
                                    Else
                                        If phpCASHIER.LinkedObjects.IndexOf(grp.GUID) < 0 Then
                                            SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, MyJoin(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                            GoTo ABORTadding
                                        End If
                                    End If
                                End If
                                If IsNothing(grp) = True Then grp = NullGroup
                                ' The new client's first IP/MAC node takes the given IP and MAC,
                                ' and tariff and group are assigned by name.
                                Dim newUser As New User(False)
                                newUser.Autorize.Client = vrs(0)
                                newUser.Autorize.Login = vrs(1)
                                newUser.Autorize.Pass = vrs(2)
                                newUser.Autorize.IP_MAC(0).IP = vrs(3)
                                newUser.Autorize.IP_MAC(0).MAC = vrs(4)
                                newUser.Billing.SetTarif(tarif.Name)
                                newUser.Billing.SetGroup(grp.Name)
                                Dim sfsf As InitiatorType = InitiatorType.CashierAPI
                                WriteActionLog(InitiatorAction.ClientAdded, sfsf, phpCASHIER.GUID, newUser.Autorize.ShortGUID, 0, newUser.Autorize.Client)
                                ' CleanUserAndAdd decides whether the client joins the active
                                ' list; a refusal is reported as "Client with same params already
                                ' exist!".
                                Dim cAD As Boolean = CleanUserAndAdd(newUser)
                                If cAD = True Then
                                    InitUser(newUser)
                                    SendToPHP(PHPterminl, MakePHPanswer("OK", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Other, MyJoin(Path.ToArray, ".").TrimEnd("."), "Client with same params already exist!")
                                End If
' The label sits at the end of the success branch, so an aborted add skips the remaining steps and
' the Else, leaving the error already sent as the only reply.
ABORTadding:
                            Else
                                SendPHPerror(PHPterminl, PHP_State.Invalid_data, MyJoin(Path.ToArray, ".").TrimEnd("."))
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, MyJoin(Path.ToArray, ".").TrimEnd("."), phpCASHIER.CashierLogin)
                        End If
                    End If
                Case "GETTOPONYMS"
                    If PathCount - 1 > PositionId Then GoTo InvalidPath
                    ' A numeric level is required; ReadToponyms is called before the toponym list
                    ' is read.
                    If IsNumeric(Value("value")) = True Then
                        ReadToponyms()
                        Dim Serratz As New Text.StringBuilder
                        Dim LVL As Integer = Value("value")
                        Dim forSoft As Boolean = False
                        ' A level of 10 or more requests the soft-module view: 10 is subtracted
                        ' and soft activation is required, otherwise an Activation error with an
                        ' empty path is sent and the method exits.
                        If LVL >= 10 Then LVL -= 10 : forSoft = True : If MyParams.Activation.NoProblemSoft = False Then SendPHPerror(PHPterminl, PHP_State.Activation, "", "No activation for soft module!") : Exit Sub
                        If forSoft = True Then
                            ' UsersideAddresses is read as pairs; the pair whose second item
                            ' equals the requested level supplies the level actually used.
                            ' Example: with {3, 2, 5, 4}, request 14 gives 4, the pair (5, 4)
                            ' matches and level 5 is listed. With no match the level is kept.
                            For i = 0 To MyParams.UsersideAddresses.Count - 1 Step 2
                                If MyParams.UsersideAddresses(i + 1) = LVL Then
                                    LVL = MyParams.UsersideAddresses(i)
                                    Exit For
                                End If
                            Next
                        End If
                        Serratz.Append("[")
                        For i = 0 To MyParams.Toponyms.Count - 1
                            Dim tp As ToponymsClass = MyParams.Toponyms(i)
                            If Not IsNothing(tp) = True Then
                                If tp.Level = LVL Then
                                    Dim ParentID As Long = tp.Parent
                                    ' In the soft view a mapped level of 4 reports the parent's
                                    ' parent instead of the direct parent, when that parent
                                    ' exists.
                                    If forSoft = True And LVL = 4 Then
                                        Dim prnt As ToponymsClass = FindToponymByID(ParentID)
                                        If Not IsNothing(prnt) = True Then
                                            ParentID = prnt.Parent
                                        End If
                                    End If
                                    ' Each toponym is one quoted string "id|parent|name" with the
                                    ' name escaped by EscapeString2; for example id 12, parent 7
                                    ' and name Main give "12|7|Main".
                                    Serratz.Append($"""{tp.id}|{ParentID}|{EscapeString2(tp.Name)}"",")
                                End If
                            End If
                        Next
                        ' TrimEnd drops the final comma, and with no matching toponym the text is
                        ' just "[" so the answer becomes "[]".
                        SendToPHP(PHPterminl, MakePHPanswer($"{Serratz.ToString.TrimEnd(",")}]", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Serratz.Clear()
                        Serratz = Nothing
                        ClearAfterUS = True
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_Number, MyJoin(Path.ToArray, ".").TrimEnd("."), "Incorrect level number!")
                    End If
                Case Else
                    GoTo InvalidPath
            End Select
        Catch ex As Exception
            ' Any exception from a branch, such as a failed conversion of a value, is logged and
            ' answered with its message under PHP_State.Other, provided the terminal object is
            ' present.
            ErrorToLog(ex, , True)
            If Not IsNothing(PHPterminl) = True Then
                SendToPHP(PHPterminl, MakePHPanswer($"Unknown error: {ex.Message}", MyJoin(Path.ToArray, ".").TrimEnd("."), PHP_State.Other))
            End If
        End Try
        ' Ends the normal path so execution does not fall into the InvalidPath label below.
        Exit Sub
' Reached only by GoTo from the length checks and Case Else branches, including ones nested inside
' the Try, and answered with Bad_Path and "Unknown path!".
InvalidPath:
        SendPHPerror(PHPterminl, PHP_State.Bad_Path, MyJoin(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
    End Sub

End Class
End Namespace
