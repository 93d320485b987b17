Imports System.Net.Sockets
Imports System.Text

Namespace ZentaLia
Partial Class ServiceBG

    Friend Sub ProcessPHPcommand(ByVal PHPterminl As Settings.ConnectedPHPTerminalInfo, ByVal Path As List(Of String), ByVal Value As Dictionary(Of String, Object), Optional ByVal PacketQuery As Boolean = False)

        Try
            If ExitInitialized Then Exit Sub
            Dim client As TcpClient = PHPterminl.Tclient
            Dim valJS As Dictionary(Of String, Object) = Value
            Dim minLevel As Integer = 0
            Dim maxLevel As Integer = Path.Count
            If Not IsNothing(valJS) Then
                If Not valJS.ContainsKey("value") Then
                    SendToPHP(PHPterminl, MakePHPanswer("Value not set!", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.Value_Not_Set))
                    Exit Sub
                End If
            End If
            Path.AddRange({"", "", "", "", "", "", ""})
            Select Case Path(0).ToUpper

                Case "GETCLIENTS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)

                    If Not IsNothing(ChashierINFO) Then
                        Dim Answer As New StringBuilder
                        If IsNothing(valJS) Then
                            Answer.Append("[")
                            Dim templist As New List(Of User)
                            templist.AddRange(UsersArray)
                            templist.AddRange(RemovedUsers)
                            For i2 As Integer = templist.Count - 1 To 0 Step -1
                                Dim finduser As User = templist(i2)
                                If ChashierINFO.LinkedObjects.IndexOf(finduser.Billing.Tarif.GUID) >= 0 Or ChashierINFO.LinkedObjects.IndexOf(finduser.Billing.Group.GUID) >= 0 Then
                                    Answer.Append(finduser.Autorize.ShortGUID & ",")
                                End If
                            Next
                            templist.Clear()
                            templist = Nothing
                            If Answer.Length > 2 Then Answer.Length -= 1
                            Answer.Append("]")
                            SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            Dim valJS2 As String = valJS("value")
                            If valJS2.StartsWith("*") Or valJS2.EndsWith("*") Then
                                Answer.Append("[")
                                Dim usrlist As New List(Of User)
                                SyncLock UsersArray
                                    usrlist.AddRange(UsersArray)
                                End SyncLock
                                valJS2 = valJS2.TrimStart("*").TrimEnd("*").ToUpper
                                For i2 As Integer = usrlist.Count - 1 To 0 Step -1
                                    Dim finduser As User = usrlist(i2)
                                    If ChashierINFO.LinkedObjects.IndexOf(finduser.Billing.Tarif.GUID) >= 0 Or ChashierINFO.LinkedObjects.IndexOf(finduser.Billing.Group.GUID) >= 0 Then
                                        Dim matched As Boolean = False
                                        For i3 As Integer = finduser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            Dim ipmac As IP_MAC_Info = finduser.Autorize.IP_MAC(i3)
                                            If ipmac.IP.Contains(valJS2) Or ipmac.MAC.ToUpper.Contains(valJS2) Or ipmac.AdditionalCrendential.LoginUP.Contains(valJS2) Then
                                                matched = True
                                                Exit For
                                            End If
                                        Next
                                        If matched Or finduser.Autorize.ClientUP.Contains(valJS2) Or finduser.Autorize.LoginUP.Contains(valJS2) Or finduser.PersonalInfo.FIO_UP.Contains(valJS2) Or finduser.PersonalInfo.Mail.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.MobileTel.Contains(valJS2) Or
                                               finduser.Billing.Tarif.NameUP.Contains(valJS2) Or finduser.Billing.Group.NameUP.Contains(valJS2) Or finduser.PersonalInfo.Contract.Contains(valJS2) Or finduser.PersonalInfo.Address_UP.Contains(valJS2) Or finduser.PersonalInfo.Address2_UP.Contains(valJS2) Or
                                               finduser.PersonalInfo.Comments.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.Comments2.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.Comments3.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.Comments4.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.Company.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.Principal.ToUpper.Contains(valJS2) Or
                                               finduser.PersonalInfo.LegalAddress.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.MailingAddress.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.BillingAddress.ToUpper.Contains(valJS2) Or finduser.PersonalInfo.LS.Contains(valJS2) Or finduser.PersonalInfo.RS.Contains(valJS2) Or finduser.PersonalInfo.INN.Contains(valJS2) Then
                                            Answer.Append(finduser.Autorize.ShortGUID & ",")
                                        Else
                                            For i3 As Integer = finduser.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                                Dim [field] As User.PersonalInfo2.FieldsAndValues = finduser.PersonalInfo.Fields(i3)
                                                If [field].FieldType = FieldTypeInfo.ListValue Or [field].FieldType = FieldTypeInfo.MAC_Address Or [field].FieldType = FieldTypeInfo.NumValue Or [field].FieldType = FieldTypeInfo.TextValue Then
                                                    If [field].FieldValue.ToString.ToUpper.Contains(valJS2) Then
                                                        Answer.Append(finduser.Autorize.ShortGUID & ",")
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                Next

                                If Answer.Length > 1 Then Answer = Answer.Remove(Answer.Length - 1, 1)
                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                usrlist.Clear()
                                usrlist = Nothing
                            Else
                                Dim user As User = FindUSRindex2(valJS2)
                                If Not IsNothing(user) Then
                                    If ChashierINFO.LinkedObjects.IndexOf(user.Billing.Tarif.GUID) >= 0 Or ChashierINFO.LinkedObjects.IndexOf(user.Billing.Group.GUID) >= 0 Then
                                        Answer.Append("[")
                                        Answer.Append(user.Autorize.ShortGUID)
                                        Answer.Append("]")
                                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                                End If
                            End If
                        End If
                        Answer.Clear()
                        Answer = Nothing
                    End If

                Case "GETCLIENTSFORUSERSIDE"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        Dim Answer As New StringBuilder
                        Answer.Append("[")
                        Dim FindGUID As Long = -1
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then FindGUID = Value("value")
                        End If
                        If FindGUID >= 0 Then
                            Dim findUSR As User = FindUSRindexFromShortGUID(FindGUID)
                            If Not IsNothing(findUSR) Then
                                If ChashierINFO.LinkedObjects.IndexOf(findUSR.Billing.Tarif.GUID) >= 0 Or ChashierINFO.LinkedObjects.IndexOf(findUSR.Billing.Group.GUID) >= 0 Then
                                    Dim str As String = GetUserStringForUserSide(findUSR)
                                    If str.Length > 10 Then Answer.Append(str & ",")
                                End If
                            End If
                        Else
                            Dim templist As New List(Of User)
                            templist.AddRange(UsersArray)
                            For i2 As Integer = templist.Count - 1 To 0 Step -1
                                Dim finduser As User = templist(i2)
                                If ChashierINFO.LinkedObjects.IndexOf(finduser.Billing.Tarif.GUID) >= 0 Or ChashierINFO.LinkedObjects.IndexOf(finduser.Billing.Group.GUID) >= 0 Then
                                    Dim str As String = GetUserStringForUserSide(finduser)
                                    If str.Length > 10 Then Answer.Append(str & ",")
                                End If
                            Next
                            templist.Clear()
                            templist = Nothing
                        End If
                        If Answer.Length > 2 Then Answer.Length -= 1
                        Answer.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Answer.Clear()
                        Answer = Nothing
                    End If

                Case "GETTARIFFSFORUSERSIDE"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        Dim Answer As New StringBuilder
                        Answer.Append("[")
                        Dim FindGUID As Long = -1
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then FindGUID = Value("value")
                        End If
                        If FindGUID >= 0 Then
                            Dim findTRF As TarifInfo = FindTarifIndexFromGUID(FindGUID)
                            If Not IsNothing(findTRF) Then
                                If ChashierINFO.LinkedObjects.IndexOf(findTRF.GUID) >= 0 Then
                                    Dim str As String = GetTariffStringForUserSide(findTRF)
                                    If str.Length > 10 Then Answer.Append(str & ",")
                                End If
                            End If
                        Else
                            For i2 As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                                Dim findTRF As TarifInfo = MyParams.Tarifs(i2)
                                If Not IsNothing(findTRF) Then
                                    If ChashierINFO.LinkedObjects.IndexOf(findTRF.GUID) >= 0 Then
                                        Dim str As String = GetTariffStringForUserSide(findTRF)
                                        If str.Length > 10 Then
                                            Answer.Append(str & ",")
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        If Answer.Length > 2 Then Answer.Length -= 1
                        Answer.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Answer.Clear()
                        Answer = Nothing
                    End If

                Case "GETGROUPSFORUSERSIDE"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        Dim Answer As New StringBuilder
                        Answer.Append("[")
                        Dim FindGUID As Long = -1
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then FindGUID = Value("value")
                        End If
                        If FindGUID >= 0 Then
                            Dim findGRP As GroupInfo = FindGroupIndexFromGUID(FindGUID)
                            If Not IsNothing(findGRP) Then
                                If ChashierINFO.LinkedObjects.IndexOf(findGRP.GUID) >= 0 Then
                                    Dim str As String = GetGroupStringForUserSide(findGRP)
                                    If str.Length > 10 Then Answer.Append(str & ",")
                                End If
                            End If
                        Else
                            For i2 As Integer = MyParams.Groups.Count - 1 To 0 Step -1
                                Dim findGRP As GroupInfo = MyParams.Groups(i2)
                                If Not IsNothing(findGRP) Then
                                    If ChashierINFO.LinkedObjects.IndexOf(findGRP.GUID) >= 0 Then
                                        Dim str As String = GetGroupStringForUserSide(findGRP)
                                        If str.Length > 10 Then Answer.Append(str & ",")
                                    End If
                                End If
                            Next
                        End If
                        If Answer.Length > 2 Then Answer.Length -= 1
                        Answer.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Answer.Clear()
                        Answer = Nothing
                    End If

                Case "GETSERVICESFORUSERSIDE"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        Dim Answer As New StringBuilder
                        Answer.Append("[")
                        Dim FindGUID As Long = -1
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then FindGUID = Value("value")
                        End If
                        If FindGUID >= 0 Then
                            Dim findSRVC As CustomServiceInfo = FindServiceIndexFromGUID(FindGUID)
                            If Not IsNothing(findSRVC) Then
                                Dim str As String = GetServiceStringForUserSide(findSRVC)
                                If str.Length > 10 Then Answer.Append(str & ",")
                            End If
                        Else
                            For i2 As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                                Dim findSRVC As CustomServiceInfo = MyParams.ClientServices(i2)
                                If Not IsNothing(findSRVC) Then
                                    Dim str As String = GetServiceStringForUserSide(findSRVC)
                                    If str.Length > 10 Then Answer.Append(str & ",")
                                End If
                            Next
                        End If
                        If Answer.Length > 2 Then Answer.Length -= 1
                        Answer.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Answer.Clear()
                        Answer = Nothing
                    End If

                Case "GETSTATUSESFORUSERSIDE"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        Dim Answer As New StringBuilder
                        Answer.Append("[")
                        Dim FindGUID As Long = -1
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then FindGUID = Value("value")
                        End If
                        If FindGUID >= 0 Then
                            Dim findSTTS As UsersStatusesInfo = FindStatus(FindGUID)
                            If Not IsNothing(findSTTS) Then
                                Dim str As String = GetStatusStringForUserSide(findSTTS)
                                If str.Length > 10 Then Answer.Append(str & ",")
                            End If
                        Else
                            For i2 As Integer = MyParams.UsersStatuses.Count - 1 To 0 Step -1
                                Dim findSTTS As UsersStatusesInfo = MyParams.UsersStatuses(i2)
                                If Not IsNothing(findSTTS) Then
                                    Dim str As String = GetStatusStringForUserSide(findSTTS)
                                    If str.Length > 10 Then Answer.Append(str & ",")
                                End If
                            Next
                        End If
                        If Answer.Length > 2 Then Answer.Length -= 1
                        Answer.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Answer.Clear()
                        Answer = Nothing
                    End If

                Case "GETFIELDSFORUSERSIDE"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        Dim Answer As New StringBuilder
                        Answer.Append("[")
                        Dim FindGUID As Long = -1
                        If Not IsNothing(Value) Then
                            If IsNumeric(Value("value")) Then FindGUID = Value("value")
                        End If
                        If FindGUID >= 0 Then
                            Dim findFLD As Fields = FindFields(FindGUID)
                            If Not IsNothing(findFLD) Then
                                Dim str As String = GetFieldStringForUserSide(findFLD)
                                If str.Length > 10 Then Answer.Append(str & ",")
                            End If
                        Else
                            For i2 As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                                Dim findFLD As Fields = MyParams.FieldsList(i2)
                                If Not IsNothing(findFLD) Then
                                    Dim str As String = GetFieldStringForUserSide(findFLD)
                                    If str.Length > 10 Then Answer.Append(str & ",")
                                End If
                            Next
                        End If
                        If Answer.Length > 2 Then Answer.Length -= 1
                        Answer.Append("]")
                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Answer.Clear()
                        Answer = Nothing
                    End If

                Case "GETMONEYACCOUNTS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.MoneyAccounts) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.MoneyAccounts.Count - 1 To 0 Step -1
                                    Dim findACC As MoneyAccountInfo = MyParams.MoneyAccounts(i2)
                                    Answer.Append(findACC.GUID & ",")
                                Next
                                If Answer.Length > 2 Then Answer.Length -= 1
                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim fndACC As MoneyAccountInfo = FindMoneyAccountFromName(Value("value"))
                                If Not IsNothing(fndACC) Then
                                    Answer.Append(fndACC.GUID)
                                    SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                End If
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETTARIFFS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.ProcessTarifs) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                                    Dim findTRF As TarifInfo = MyParams.Tarifs(i2)
                                    If ChashierINFO.LinkedObjects.IndexOf(findTRF.GUID) >= 0 Then Answer.Append(findTRF.GUID & ",")
                                Next
                                If Answer.Length > 2 Then Answer.Length -= 1
                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim fndTRF As TarifInfo = FindTarifIndex(Value("value"))
                                If Not IsNothing(fndTRF) Then
                                    If ChashierINFO.LinkedObjects.IndexOf(fndTRF.GUID) >= 0 Then
                                        Answer.Append(fndTRF.GUID)
                                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                End If
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETGROUPS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.ProcessGroups) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.Groups.Count - 1 To 0 Step -1
                                    Dim findGRP As GroupInfo = MyParams.Groups(i2)
                                    If ChashierINFO.LinkedObjects.IndexOf(findGRP.GUID) >= 0 Then Answer.Append(findGRP.GUID & ",")
                                Next
                                If Answer.Length > 2 Then Answer.Length -= 1
                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim fndGRP As GroupInfo = FindGroupIndex(Value("value"))
                                If Not IsNothing(fndGRP) Then
                                    If ChashierINFO.LinkedObjects.IndexOf(fndGRP.GUID) >= 0 Then
                                        Answer.Append(fndGRP.GUID)
                                        SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                End If
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETFIELDS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.EditClient) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                                    Dim findFLD As Fields = MyParams.FieldsList(i2)
                                    Answer.Append(findFLD.GUID & ",")
                                Next
                                If Answer.Length > 2 Then Answer.Length -= 1
                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim fndFLD As Fields = FindFields2(Value("value"))
                                If Not IsNothing(fndFLD) Then
                                    Answer.Append(fndFLD.GUID)
                                    SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Field not found!")
                                End If
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETSTATUSES"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.EditClient) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.UsersStatuses.Count - 1 To 0 Step -1
                                    Dim fndSTTS As UsersStatusesInfo = MyParams.UsersStatuses(i2)
                                    Answer.Append(fndSTTS.GUID & ",")
                                Next
                                If Answer.Length > 2 Then Answer.Length -= 1
                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim fndSTTS As UsersStatusesInfo = FindStatus(Value("value"))
                                If Not IsNothing(fndSTTS) Then
                                    Answer.Append(fndSTTS.GUID)
                                    SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Status not found!")
                                End If
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETINTERFACES"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.ProcessMikroTik) Then
                            If IsNothing(Value) Then
                                Dim Answer As New StringBuilder
                                Dim result() As Object = {-1, ""}
                                If CheckPHPkeys(PHPterminl, 0, result, valJS) Then
                                    result(1) = result(1).ToString.ToUpper
                                    Dim tkList As New List(Of Connection)
                                    If result(0) <= 0 Then
                                        For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                            Dim conn As Connection = MyParams.ConnectParams(i)
                                            tkList.Add(conn)
                                        Next
                                    Else
                                        Dim conn As Connection = FindTikIndexFromGUID2(result(0))
                                        If Not IsNothing(conn) Then
                                            tkList.Add(conn)
                                        End If
                                    End If
                                    Answer.Append("[")
                                    For Each conn As Connection In tkList
                                        For i2 As Integer = conn.InterfaceBallance.Count - 1 To 0 Step -1
                                            Dim findIFACE As InterfaceBallanceInfo = conn.InterfaceBallance(i2)
                                            If result(1).ToString.Length = 0 Or findIFACE.InterfaceNameUP = result(1) Then Answer.Append(findIFACE.GUID & ",")
                                        Next
                                    Next
                                    If Answer.Length > 1 Then Answer.Length -= 1
                                    Answer.Append("]")
                                    SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                End If
                                Answer.Clear()
                                Answer = Nothing
                            Else
                                Dim fndIFACE As InterfaceBallanceInfo = FindBallancedInterfaceIndex2(Value("value"))
                                If Not IsNothing(fndIFACE) Then
                                    SendToPHP(PHPterminl, MakePHPanswer(fndIFACE.GUID, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                                End If
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETMIKROTIKS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.ProcessMikroTik) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    Dim findTIK As Connection = MyParams.ConnectParams(i2)

                                    Answer.Append(findTIK.GUID & If(i2 > 0, ",", ""))
                                Next

                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim answerSplit() As String = Value("value").ToString.Split(":")
                                Dim Host As String = answerSplit(0)
                                Dim Port As Integer = 8728
                                If answerSplit.Length > 1 Then
                                    If IsNumeric(answerSplit(1)) Then Port = answerSplit(1)
                                End If

                                Dim TIK As Connection = Nothing
                                Dim idx As Integer = FindTikIndex(Host, Port)
                                If idx > -1 Then TIK = MyParams.ConnectParams(idx)

                                If Not IsNothing(TIK) Then
                                    Answer.Append(TIK.GUID)
                                    SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Router not found!")
                                End If
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETFIRSTFREECONTRACT"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.CreateClient) Then
                            SendToPHP(PHPterminl, MakePHPanswer(GetFirstFreeContract(True, If(IsNothing(Value), 0, Value("value"))), Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETARCHIVETARIFF"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.ProcessTarifs) Then
                            If IsNothing(Value) Then
                                SendToPHP(PHPterminl, MakePHPanswer(MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                SendPHPerror(PHPterminl, PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETIPPOOLS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.Administration) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.DHCPPools.Count - 1 To 0 Step -1
                                    Dim findDHCPpool As DHCPpool = MyParams.DHCPPools(i2)
                                    Answer.Append(findDHCPpool.GUID & If(i2 > 0, ",", ""))
                                Next

                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Dim findDHCPpool As DHCPpool = FindDHCPPoolIndexFromName2(Value("value"))
                                If Not IsNothing(findDHCPpool) Then
                                    Answer.Append(findDHCPpool.GUID)
                                    SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "DHCP pool not found!")
                                End If
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETFIRSTFREEIP"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.EditClient) Or ChashierINFO.CheckPermission(CashierPermission.CreateClient) Then
                            Dim result() As Object = {-1, 0, -1, -1}
                            If CheckPHPkeys(PHPterminl, 0, result, valJS) Then
                                Dim findUSR As User = Nothing
                                Dim findTRF As TarifInfo = FindTarifIndexFromGUID(result(2))
                                Dim findGRP As GroupInfo = FindGroupIndexFromGUID(result(3))
                                SendToPHP(PHPterminl, MakePHPanswer(GetFirstFreeIP(True, result(0), result(1), , , findGRP, findTRF), Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "SENDSMS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim result() As Object = {"", "", Now, False, False, False}
                    If CheckPHPkeys(PHPterminl, 2, result, valJS) Then
                        Dim Mobile As String = result(0)
                        Dim Message As String = result(1)
                        Dim DateSet As Date = result(2)
                        Dim IsFlash As Boolean = result(3)
                        Dim IsTranslit As Boolean = result(4)
                        Dim IsToMessangers As Boolean = result(5)
                        Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                        If Not IsNothing(ChashierINFO) Then
                            If ChashierINFO.CheckPermission(CashierPermission.SendSMSorEmail) Then
                                Dim findUSR As User = FindUSRindex2(Mobile)
                                If Not IsNothing(findUSR) Or IsNumeric(Mobile.Trim.TrimStart("+")) Then
                                    If MyParams.Activation.NoProblem Then
                                        If IsTranslit Then Message = Translit(Message)
                                        Dim SCINFO As New SMS_SEND_INFO(0, Message, findUSR, -1, If(IsNothing(findUSR), Mobile, ""), True, DateSet, IsFlash, -1, IsToMessangers, False)
                                        MyParams.SMS_Stack.Add(SCINFO)
                                        SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                    Else
                                        SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use SMS functions.", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                    End If
                                Else
                                    SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Client not found or bad mobile number!")
                                End If
                            Else
                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                            End If
                        End If
                    End If

                Case "TARIFF"
                    If IsNumeric(Path(1)) Then
                        Dim TRFinfo As TarifInfo = FindTarifIndexFromGUID(Path(1))
                        If Not IsNothing(TRFinfo) Then
                            Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(chashierINFO) Then
                                If chashierINFO.LinkedObjects.IndexOf(TRFinfo.GUID) < 0 Then GoTo notfoundTariff
                                minLevel = 2
                                Dim nextpath As String = Path(2).ToUpper
                                Select Case nextpath

                                    Case "NAME"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If IsNothing(Value) Then
                                            SendToPHP(PHPterminl, MakePHPanswer(TRFinfo.Name, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If chashierINFO.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, chashierINFO.GUID, TRFinfo.GUID, 0, Value("value"), TRFinfo.Name, "")
                                                TRFinfo.Name = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If

                                    Case "TARIFFICATIONINFO"
                                        PHP_Tariff_TarifficationInfo(Path, minLevel, TRFinfo, SVCc, chashierINFO, client, Value, PHPterminl, maxLevel, valJS)

                                    Case "BILLINGINFO"
                                        PHP_Tariff_BillingInfo(Path, minLevel, TRFinfo, SVCc, chashierINFO, client, Value, PHPterminl, maxLevel, valJS)

                                    Case Else
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")

                                End Select
                            End If
                        Else
notfoundTariff:
                            SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, Join(Path.ToArray, ".").TrimEnd("."), "Bad tariff ID!")
                    End If

                Case "GROUP"
                    If IsNumeric(Path(1)) Then
                        Dim GRPinfo As GroupInfo = FindGroupIndexFromGUID(Path(1))
                        If Not IsNothing(GRPinfo) Then
                            Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(chashierINFO) Then
                                If chashierINFO.LinkedObjects.IndexOf(GRPinfo.GUID) < 0 Then GoTo notfoundGroup
                                minLevel = 2
                                Dim nextpath As String = Path(2).ToUpper
                                Select Case nextpath

                                    Case "NAME"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If IsNothing(Value) Then
                                            SendToPHP(PHPterminl, MakePHPanswer(GRPinfo.Name, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If chashierINFO.CheckPermission(CashierPermission.ProcessGroups) Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.CashierAPI, chashierINFO.GUID, GRPinfo.GUID, 0, Value("value"), GRPinfo.Name, "")
                                                GRPinfo.Name = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If

                                End Select
                            End If

                        Else
notfoundGroup:
                            SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, Join(Path.ToArray, ".").TrimEnd("."), "Bad group ID!")
                    End If

                Case "FIELD"
                    If IsNumeric(Path(1)) Then
                        Dim FLDinfo As Fields = FindFields(Path(1))
                        If Not IsNothing(FLDinfo) Then
                            Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(chashierINFO) Then
                                minLevel = 2
                                Dim nextpath As String = Path(2).ToUpper
                                Select Case nextpath

                                    Case "NAME"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If IsNothing(Value) Then
                                            SendToPHP(PHPterminl, MakePHPanswer(FLDinfo.FieldName, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If chashierINFO.CheckPermission(CashierPermission.Administration) Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.FieldEdit, InitiatorType.CashierAPI, chashierINFO.GUID, FLDinfo.GUID, 0, Value("value"), FLDinfo.FieldName, "")
                                                FLDinfo.FieldName = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If

                                End Select
                            End If

                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, Join(Path.ToArray, ".").TrimEnd("."), "Bad group ID!")
                    End If

                Case "STATUS"
                    If IsNumeric(Path(1)) Then
                        Dim STTSinfo As UsersStatusesInfo = FindStatus(Path(1))
                        If Not IsNothing(STTSinfo) Then
                            Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(chashierINFO) Then
                                minLevel = 2
                                Dim nextpath As String = Path(2).ToUpper
                                Select Case nextpath

                                    Case "NAME"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If IsNothing(Value) Then
                                            SendToPHP(PHPterminl, MakePHPanswer(STTSinfo.StatusName, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            If chashierINFO.CheckPermission(CashierPermission.ProcessTarifs) Then
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                WriteActionLog(InitiatorAction.StatusEdit, InitiatorType.CashierAPI, chashierINFO.GUID, STTSinfo.GUID, 0, Value("value"), STTSinfo.StatusName, "")
                                                STTSinfo.StatusName = Value("value")
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If
                                End Select
                            End If

                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Status not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, Join(Path.ToArray, ".").TrimEnd("."), "Bad status ID!")
                    End If

                Case "LANINTERFACE"
                    If IsNumeric(Path(1)) Then
                        Dim IFACEinfo As InterfaceBallanceInfo = FindBallancedInterfaceIndexFromGUID2(Path(1))
                        If Not IsNothing(IFACEinfo) Then
                            Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(chashierINFO) Then
                                minLevel = 2
                                Dim nextpath As String = Path(2).ToUpper
                                Select Case nextpath

                                    Case "NAME"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If IsNothing(Value) Then
                                            SendToPHP(PHPterminl, MakePHPanswer(IFACEinfo.InterfaceName, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                                        End If
                                End Select
                            End If

                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Interface not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, Join(Path.ToArray, ".").TrimEnd("."), "Bad interface ID!")
                    End If

                Case "GETSERVICES"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim ChashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                    If Not IsNothing(ChashierINFO) Then
                        If ChashierINFO.CheckPermission(CashierPermission.ProcessServices) Then
                            Dim Answer As New StringBuilder
                            If IsNothing(Value) Then
                                Answer.Append("[")
                                For i2 As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                                    Dim findSRVC As CustomServiceInfo = MyParams.ClientServices(i2)
                                    Answer.Append(findSRVC.GUID & ",")
                                Next

                                For i2 As Integer = MyParams.Turbos.Count - 1 To 0 Step -1
                                    Dim findSRVC As TurboInfo = MyParams.Turbos(i2)
                                    Answer.Append(findSRVC.GUID & ",")
                                Next
                                For i2 As Integer = MyParams.DelayedPays.Count - 1 To 0 Step -1
                                    Dim findSRVC As DelayedFeeInfo = MyParams.DelayedPays(i2)
                                    Answer.Append(findSRVC.GUID & ",")
                                Next
                                For i2 As Integer = MyParams.Reservings.Count - 1 To 0 Step -1
                                    Dim findSRVC As ReservingInfo = MyParams.Reservings(i2)
                                    Answer.Append(findSRVC.GUID & ",")
                                Next

                                If Answer.Length > 2 Then Answer.Length -= 1
                                Answer.Append("]")
                                SendToPHP(PHPterminl, MakePHPanswer(Answer.ToString, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                            Else
                                Value.Item("value") = Value.Item("value").ToString.ToUpper
                                For i2 As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                                    Dim findSRVC As CustomServiceInfo = MyParams.ClientServices(i2)
                                    If findSRVC.NameUP = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(findSRVC.GUID, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        GoTo exwhile
                                    End If
                                Next
                                For i2 As Integer = MyParams.Turbos.Count - 1 To 0 Step -1
                                    Dim findSRVC As TurboInfo = MyParams.Turbos(i2)
                                    If findSRVC.Name.ToUpper = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(findSRVC.GUID, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        GoTo exwhile
                                    End If
                                Next
                                For i2 As Integer = MyParams.DelayedPays.Count - 1 To 0 Step -1
                                    Dim findSRVC As DelayedFeeInfo = MyParams.DelayedPays(i2)
                                    If findSRVC.NameUP = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(findSRVC.GUID, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        GoTo exwhile
                                    End If
                                Next
                                For i2 As Integer = MyParams.Reservings.Count - 1 To 0 Step -1
                                    Dim findSRVC As ReservingInfo = MyParams.Reservings(i2)
                                    If findSRVC.Name.ToUpper = Value("value") Then
                                        SendToPHP(PHPterminl, MakePHPanswer(findSRVC.GUID, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        GoTo exwhile
                                    End If
                                Next
                                SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Service not found!")
exwhile:
                            End If
                            Answer.Clear()
                            Answer = Nothing
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), ChashierINFO.CashierLogin)
                        End If
                    End If

                Case "SERVICE"

                    If IsNumeric(Path(1)) Then
                        Dim FindGUID As Long = -1
                        Dim FindUSRobject As Object = FindServiceIndexFromGUID(Path(1))
                        If Not IsNothing(FindUSRobject) Then
                            FindGUID = DirectCast(FindUSRobject, CustomServiceInfo).GUID
                        Else
                            FindUSRobject = FindDelayedPayFromGUID(Path(1))
                            If Not IsNothing(FindUSRobject) Then
                                FindGUID = DirectCast(FindUSRobject, DelayedFeeInfo).GUID
                            Else
                                FindUSRobject = FindTurboFromGUID(Path(1))
                                If Not IsNothing(FindUSRobject) Then
                                    FindGUID = DirectCast(FindUSRobject, TurboInfo).GUID
                                Else
                                    FindUSRobject = FindReservationFromGUID(Path(1))
                                    If Not IsNothing(FindUSRobject) Then
                                        FindGUID = DirectCast(FindUSRobject, ReservingInfo).GUID
                                    End If
                                End If
                            End If
                        End If
                        If FindGUID >= 0 Then
                            Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(chashierINFO) Then
                                minLevel = 2
                                Dim nextpath As String = Path(2).ToUpper
                                Select Case nextpath

                                    Case "NAME"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If IsNothing(Value) Then
                                            If TypeOf FindUSRobject Is CustomServiceInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, CustomServiceInfo).Name, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf FindUSRobject Is DelayedFeeInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, DelayedFeeInfo).Name, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf FindUSRobject Is TurboInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, TurboInfo).Name, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf FindUSRobject Is ReservingInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, ReservingInfo).Name, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            End If
                                        Else
                                            If chashierINFO.CheckPermission(CashierPermission.EditServices) Then
                                                Dim comment As String = ""
                                                If TypeOf FindUSRobject Is CustomServiceInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    DirectCast(FindUSRobject, CustomServiceInfo).Name = Value("value")
                                                    comment = DirectCast(FindUSRobject, CustomServiceInfo).Name
                                                ElseIf TypeOf FindUSRobject Is DelayedFeeInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    DirectCast(FindUSRobject, DelayedFeeInfo).Name = Value("value")
                                                    comment = DirectCast(FindUSRobject, DelayedFeeInfo).Name
                                                ElseIf TypeOf FindUSRobject Is TurboInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    DirectCast(FindUSRobject, TurboInfo).Name = Value("value")
                                                    comment = DirectCast(FindUSRobject, TurboInfo).Name
                                                ElseIf TypeOf FindUSRobject Is ReservingInfo Then
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                    DirectCast(FindUSRobject, ReservingInfo).Name = Value("value")
                                                    comment = DirectCast(FindUSRobject, ReservingInfo).Name
                                                End If
                                                WriteActionLog(InitiatorAction.ServiceEdit, InitiatorType.CashierAPI, chashierINFO.GUID, FindGUID, 0, Value("value"), comment, "")

                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If

                                    Case "SUBSCRIPTIONFEE"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If IsNothing(Value) Then
                                            If TypeOf FindUSRobject Is CustomServiceInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, CustomServiceInfo).PaySize, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf FindUSRobject Is DelayedFeeInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, DelayedFeeInfo).DelayedFeeCost, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf FindUSRobject Is TurboInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, TurboInfo).TurboCost, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            ElseIf TypeOf FindUSRobject Is ReservingInfo Then
                                                SendToPHP(PHPterminl, MakePHPanswer(DirectCast(FindUSRobject, ReservingInfo).PaySize, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            End If
                                        Else
                                            If chashierINFO.CheckPermission(CashierPermission.EditServices) Then
                                                If IsNumeric(Value("value")) Then
                                                    Dim comment As String = ""
                                                    If TypeOf FindUSRobject Is CustomServiceInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        DirectCast(FindUSRobject, CustomServiceInfo).PaySize = Value("value")
                                                        comment = DirectCast(FindUSRobject, CustomServiceInfo).Name
                                                    ElseIf TypeOf FindUSRobject Is DelayedFeeInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        DirectCast(FindUSRobject, DelayedFeeInfo).DelayedFeeCost = Value("value")
                                                        comment = DirectCast(FindUSRobject, DelayedFeeInfo).Name
                                                    ElseIf TypeOf FindUSRobject Is TurboInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        DirectCast(FindUSRobject, TurboInfo).TurboCost = Value("value")
                                                        comment = DirectCast(FindUSRobject, TurboInfo).Name
                                                    ElseIf TypeOf FindUSRobject Is ReservingInfo Then
                                                        SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                        DirectCast(FindUSRobject, ReservingInfo).PaySize = Value("value")
                                                        comment = DirectCast(FindUSRobject, ReservingInfo).Name
                                                    End If
                                                    WriteActionLog(InitiatorAction.ServiceEdit, InitiatorType.CashierAPI, chashierINFO.GUID, FindGUID, 0, Value("value"), comment, "")
                                                Else
                                                    SendPHPerror(PHPterminl, PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "")
                                                End If

                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If

                                    Case Else
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")

                                End Select
                            End If
                        Else
                            SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Service not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, Join(Path.ToArray, ".").TrimEnd("."), "Bad service ID!")
                    End If

                Case "CLIENT"
                    If IsNumeric(Path(1)) Then
                        Dim findUSR As User = FindUSRindexFromShortGUID(Path(1))
                        If IsNothing(findUSR) Then findUSR = FindRemovedUSRindexFromShortGUID(Path(1))
                        minLevel = 2
                        If Not IsNothing(findUSR) Then
                            Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)
                            If Not IsNothing(chashierINFO) Then
                                If chashierINFO.LinkedObjects.IndexOf(findUSR.Billing.Group.GUID) < 0 And chashierINFO.LinkedObjects.IndexOf(findUSR.Billing.Tarif.GUID) < 0 Then GoTo notfoundClient
                                Dim nextpath As String = Path(2).ToUpper()
                                Select Case nextpath

                                    Case "AUTORIZEINFO"
                                        PHP_Client_AutorizeInfo(Path, minLevel, findUSR, SVCc, chashierINFO, client, Value, PHPterminl, maxLevel, valJS)

                                    Case "BILLINGINFO"
                                        PHP_Client_BillingInfo(Path, minLevel, findUSR, SVCc, chashierINFO, client, Value, PHPterminl, maxLevel, valJS)

                                    Case "PERSONALDATAINFO"
                                        PHP_Client_PersonalDataInfo(Path, minLevel, findUSR, SVCc, chashierINFO, client, Value, PHPterminl, maxLevel, valJS)

                                    Case "STATUSINFO"
                                        PHP_Client_StatusInfo(Path, minLevel, findUSR, SVCc, chashierINFO, client, Value, PHPterminl, maxLevel, valJS)

                                    Case "SENDSMS"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        Dim result() As Object = {"", Now, False, False, False}
                                        If CheckPHPkeys(PHPterminl, 1, result, valJS) Then
                                            Dim Message As String = result(0)
                                            Dim DateSet As Date = result(1)
                                            Dim IsFlash As Boolean = result(2)
                                            Dim IsTranslit As Boolean = result(3)
                                            Dim IsToMessangers As Boolean = result(4)
                                            If chashierINFO.CheckPermission(CashierPermission.SendSMSorEmail) Then
                                                If MyParams.Activation.NoProblem Then
                                                    If IsTranslit Then Message = Translit(Message)
                                                    Dim SCINFO As New SMS_SEND_INFO(0, Message, findUSR, -1, "", True, DateSet, IsFlash, -1, IsToMessangers, False)
                                                    MyParams.SMS_Stack.Add(SCINFO)
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                Else
                                                    SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use SMS functions.", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If

                                    Case "REMOVE"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If chashierINFO.CheckPermission(CashierPermission.EditClient) Then
                                            If findUSR.Billing.IsRemoved = False Then
                                                RemovedUsers.Add(findUSR)
                                                UsersArray.Remove(findUSR)
                                                NeedToRemove_Users.Add(findUSR.Autorize.ShortGUID)

                                                findUSR.Billing.RemovedDate = Now

                                                Dim initType As InitiatorType = InitiatorType.CashierAPI
                                                WriteActionLog(InitiatorAction.ClientRemove, initType, chashierINFO.GUID, findUSR.Autorize.ShortGUID, 0, findUSR.Autorize.Client, "", "")
                                                MyParams.TriggerActions.Add(New TriggerActionInfo(findUSR, Settings.TriggerAction.Removed, {False, False, False}))
                                                If findUSR.Billing.MasterGUID > 0 Then
                                                    Dim findMASTER As MasterInfo = FindMasterFromGUID(findUSR.Billing.MasterGUID)
                                                    If Not IsNothing(findMASTER) Then
                                                        findMASTER.CreateLinkedUser = False
                                                    End If
                                                End If
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Other, Join(Path.ToArray, ".").TrimEnd("."), "Client already removed!")
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                        End If

                                    Case "DELETE"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If chashierINFO.CheckPermission(CashierPermission.EditClient) Then
                                            If findUSR.Billing.IsRemoved = True Then
                                                Dim initType As InitiatorType = InitiatorType.CashierAPI
                                                WriteActionLog(InitiatorAction.ClientPermanentlyDeleted, initType, chashierINFO.GUID, findUSR.Autorize.ShortGUID, 0, findUSR.Autorize.Client, "", "")
                                                RemovedUsers.Remove(findUSR)
                                                UsersArray.Remove(findUSR)
                                                NeedToRemove_Users.Add(findUSR.Autorize.ShortGUID)
                                                InitFee(findUSR, 98)
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Other, Join(Path.ToArray, ".").TrimEnd("."), "First you need to remove the client!")
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                        End If

                                    Case "RESTORE"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If chashierINFO.CheckPermission(CashierPermission.EditClient) Then
                                            If findUSR.Billing.IsRemoved = True Then
                                                Dim initType As InitiatorType = InitiatorType.CashierAPI
                                                WriteActionLog(InitiatorAction.ClientRestored, initType, chashierINFO.GUID, findUSR.Autorize.ShortGUID, 0, findUSR.Autorize.Client, "", "")
                                                findUSR.Billing.LastProcessSubscriptionFee = Now
                                                findUSR.Billing.RemovedDate = Date.MaxValue
                                                findUSR.Billing.RemovedDate = Date.MaxValue

                                                UsersArray.Add(findUSR)
                                                InitUser(findUSR)
                                                InitFee(findUSR, 98)
                                                RemovedUsers.Remove(findUSR)
                                                AddToSQLStack("UPDATE `users_list` SET `user_type` = 1 WHERE `shortguid` = " & findUSR.Autorize.ShortGUID & ";" & NewLineConst)
                                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Other, Join(Path.ToArray, ".").TrimEnd("."), "Client is not removed!")
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                        End If

                                    Case "RESETTRAFFIC"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If chashierINFO.CheckPermission(CashierPermission.EditClient) Then
                                            ResetUserTraffic(findUSR, ResetTrafficInfo.AllTraffic, InitiatorType.CashierAPI, chashierINFO.GUID)
                                            SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                        End If

                                    Case "SENDEMAIL"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        Dim result() As Object = {"", ""}
                                        If CheckPHPkeys(PHPterminl, 1, result, valJS) Then
                                            If chashierINFO.CheckPermission(CashierPermission.SendSMSorEmail) Then
                                                If MyParams.Activation.NoProblem Then
                                                    Dim EmailTo As New Mail(findUSR.PersonalInfo.Mail, result(0), findUSR)
                                                    EmailTo.Subject = result(1)
                                                    EmailTo.Yell = False
                                                    Dim Tmail As New Threading.Thread(AddressOf EmailTo.SendMail)
                                                    Tmail.Start()
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                Else
                                                    SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use email functions.", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        End If

                                    Case "SENDMESSAGETOMIKROAGENT"
                                        If (maxLevel - 1) > minLevel Then GoTo EX
                                        If Not IsNothing(Value) Then
                                            If chashierINFO.CheckPermission(CashierPermission.SendSMSorEmail) Then
                                                If MyParams.Activation.NoProblem Then
                                                    SendMessageToAgent(findUSR, Value("value"))
                                                    SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                                Else
                                                    SendToPHP(PHPterminl, MakePHPanswer("Activate MikroBILL to use message functions.", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.Activation))
                                                End If
                                            Else
                                                SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                                            End If
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.Value_Not_Set, Join(Path.ToArray, ".").TrimEnd("."), "")
                                        End If

                                    Case "GUID2"
                                        If IsNothing(Value) Then
                                            SendToPHP(PHPterminl, MakePHPanswer(findUSR.Autorize.ShortGUID2, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                                        Else
                                            SendPHPerror(PHPterminl, PHP_State.ReadonlyErr, Join(Path.ToArray, ".").TrimEnd("."), "")
                                        End If

                                    Case Else
                                        GoTo EX

                                End Select
                            End If

                        Else
notfoundClient:
                            SendPHPerror(PHPterminl, PHP_State.Not_found, Join(Path.ToArray, ".").TrimEnd("."), "Client not found!")
                        End If
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_ID, Join(Path.ToArray, ".").TrimEnd("."), "Bad client ID!")
                    End If

                Case "DISCONNECT"
                    ConnectedPHPTerminals.Remove(PHPterminl)
                    client.Close()

                Case "ADDCLIENT"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    Dim chashierINFO As CashierInfo = FindCashierIndexFromGUID(PHPterminl.ParentCashierGUID)

                    If Not IsNothing(chashierINFO) Then
                        If chashierINFO.CheckPermission(CashierPermission.CreateClient) Then
                            Dim tmpCatch() As Object = {"", "", "", "", "", "", ""}
                            If CheckPHPkeys(PHPterminl, 4, tmpCatch, valJS) Then
                                Dim findUSR As User = FindUSRindex(tmpCatch(0), False)
                                If Not IsNothing(findUSR) Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Client with same name already exist!")
                                    GoTo r
                                End If

                                findUSR = FindUSRindex2(tmpCatch(1))
                                If Not IsNothing(findUSR) Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Client with same login already exist!")
                                    GoTo r
                                End If

                                findUSR = FindUserFromIP2(ConvertIPtoINT(tmpCatch(3)))
                                If Not IsNothing(findUSR) And tmpCatch(3).ToString.Length > 0 Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Client with same IP already exist!")
                                    GoTo r
                                End If

                                If FindUSRindexFromMAC_old(tmpCatch(4)) > -1 And tmpCatch(4).ToString.Length > 0 Then
                                    SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Client with same MAC already exist!")
                                    GoTo r
                                End If

                                Dim findTRF As TarifInfo = FindTarifIndex(tmpCatch(5), False)
                                If tmpCatch(5).ToString.Length > 0 Then
                                    If IsNothing(findTRF) Then
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                        GoTo r
                                    End If
                                    If chashierINFO.LinkedObjects.IndexOf(findTRF.GUID) < 0 Then
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Tariff not found!")
                                        GoTo r
                                    End If
                                End If
                                If IsNothing(findTRF) Then findTRF = NullTarif

                                Dim findGRP As GroupInfo = FindGroupIndex(tmpCatch(6))
                                If tmpCatch(6).ToString.Length > 0 Then
                                    If IsNothing(findGRP) Then
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                        GoTo r
                                    End If
                                    If chashierINFO.LinkedObjects.IndexOf(findGRP.GUID) < 0 Then
                                        SendPHPerror(PHPterminl, PHP_State.Bad_Credentials, Join(Path.ToArray, ".").TrimEnd("."), "Group not found!")
                                        GoTo r
                                    End If
                                End If
                                If IsNothing(findGRP) Then findGRP = NullGroup

                                Dim newUSR As New User(False)
                                newUSR.Autorize.Client = tmpCatch(0)
                                newUSR.Autorize.Login = tmpCatch(1)
                                newUSR.Autorize.Pass = tmpCatch(2)
                                newUSR.Autorize.IP_MAC(0).IP = tmpCatch(3)
                                newUSR.Autorize.IP_MAC(0).MAC = tmpCatch(4)
                                newUSR.Billing.SetTarif(findTRF.Name)
                                newUSR.Billing.SetGroup(findGRP.Name)
                                Dim initType As InitiatorType = InitiatorType.CashierAPI
                                WriteActionLog(InitiatorAction.ClientAdded, initType, chashierINFO.GUID, newUSR.Autorize.ShortGUID, 0, newUSR.Autorize.Client, "", "")
                                UsersArray.Add(newUSR)
                                InitUser(newUSR)
                                SendToPHP(PHPterminl, MakePHPanswer("OK", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
r:
                            End If

                        Else
                            SendPHPerror(PHPterminl, PHP_State.Permissoins, Join(Path.ToArray, ".").TrimEnd("."), chashierINFO.CashierLogin)
                        End If
                    End If

                Case "GETTOPONYMS"
                    If (maxLevel - 1) > minLevel Then GoTo EX
                    If Not IsNothing(Value) AndAlso IsNumeric(Value("value")) Then
                        ReadToponyms(, False)
                        Dim answer As New StringBuilder
                        Dim lvLEVEL As Integer = Value("value")
                        Dim nextlevel As Boolean = False
                        If lvLEVEL >= 10 Then
                            lvLEVEL -= 10
                            nextlevel = True
                            If Not MyParams.Activation.NoProblemSoft Then
                                SendPHPerror(PHPterminl, PHP_State.Activation, "", "No activation for soft module!")
                                Exit Sub
                            End If

                        End If
                        If nextlevel Then
                            For i As Integer = 0 To MyParams.UsersideAddresses.Count - 1 Step 2
                                If MyParams.UsersideAddresses(i + 1) = lvLEVEL Then
                                    lvLEVEL = MyParams.UsersideAddresses(i)
                                    Exit For
                                End If
                            Next
                        End If
                        answer.Append("[")
                        For i2 As Integer = 0 To MyParams.Toponyms.Count - 1
                            Dim findTOP As ToponymsClass = MyParams.Toponyms(i2)
                            If Not IsNothing(findTOP) Then
                                If findTOP.Level = lvLEVEL Then
                                    Dim ParentID As Long = findTOP.Parent
                                    If nextlevel Then
                                        If lvLEVEL = 4 Then
                                            Dim dis As ToponymsClass = FindToponymByID(ParentID)
                                            If Not IsNothing(dis) Then ParentID = dis.Parent
                                        End If

                                    End If
                                    answer.Append("""" & findTOP.id & "|" & ParentID & "|" & EscapeString2(findTOP.Name) & """,")
                                End If
                            End If
                        Next
                        SendToPHP(PHPterminl, MakePHPanswer(answer.ToString.TrimEnd(",") & "]", Join(Path.ToArray, ".").TrimEnd("."), PHP_State.GoodAction))
                    Else
                        SendPHPerror(PHPterminl, PHP_State.Bad_Number, Join(Path.ToArray, ".").TrimEnd("."), "Incorrect level number!")
                    End If

                Case Else
EX:
                    SendPHPerror(PHPterminl, PHP_State.Bad_Path, Join(Path.ToArray, ".").TrimEnd("."), "Unknown path!")
            End Select
        Catch ex As Exception
            ErrorToLog(ex)
            If Not IsNothing(PHPterminl) Then
                SendToPHP(PHPterminl, MakePHPanswer("Unknown error: " & ex.Message, Join(Path.ToArray, ".").TrimEnd("."), PHP_State.Other))
            End If
        End Try

    End Sub

End Class
End Namespace
