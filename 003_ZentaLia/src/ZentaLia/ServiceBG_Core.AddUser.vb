Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml
Imports Ionic.Zip
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Renci.SshNet

Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_ADD_USER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG,
                                ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                Dim CurrentDatetime As Date = Now
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.CreateClient) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ConnectedTerminal.GlobalCurUsr.Usr = Nothing
                            ConnectedTerminal.GlobalCurUsr.WaiterGUID = 0
                            Dim NewUSR As User = SLC2.GetUserFromXML(MyCommand(2), True)
                            For i As Integer = NewUSR.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                If NewUSR.Autorize.IP_MAC(i).CreationDate = Nothing Then _
                                NewUSR.Autorize.IP_MAC(i).CreationDate = Now
                            Next
                            If Not IsNothing(NewUSR) Then
                                If IsNothing(FindIndexCore.FindUSRindexFromShortGUID(NewUSR.Autorize.ShortGUID, 0, Nothing, -1)) Then
                                    Dim ClientUSR As User = FindIndexCore.FindUSRindexH(NewUSR.Autorize.Client, False, -1, False)
                                    Dim LoginUSR As User = FindIndexCore.FindUSRindex2I(NewUSR.Autorize.LoginIntHash, UsersArray, False, 0, -1, -1)
                                    Dim ContractUSR As User = FindIndexCore.FindUSRIndexFromContractI(NewUSR.PersonalInfo.ContractNumber)

                                    Dim newClient As Boolean = False

                                    If Not IsNothing(ClientUSR) Then
                                        newClient = True
                                        Dim NewNames = GetFirstLogin(0, Nothing)
                                        If NewNames(0).Length = 0 Then NewNames(0) = GetRandomString(8, MyParams.EtalonChars)
                                        NewUSR.Autorize.Client = NewNames(0)
                                    End If
                                    If Not IsNothing(LoginUSR) Then
                                        newClient = True
                                        Dim NewLogins = GetFirstLogin(0, Nothing)
                                        If NewLogins(1).Length = 0 Then NewLogins(1) = GetRandomString(8, MyParams.EtalonChars)
                                        NewUSR.Autorize.Login = NewLogins(1)
                                    End If
                                    If Not IsNothing(ContractUSR) Then
                                        newClient = True
                                        Dim NewContractNumber As String = GetFirstFreeContract(True, 0)
                                        NewUSR.PersonalInfo.Contract = NewContractNumber
                                    End If

                                    If MyCommand.Length > 3 AndAlso MyCommand(3) = "1" Then

                                    Else
                                        If newClient Then SBG.Send(ConnectedTerminal, "ALERT_GOOD", New String() {String.Format(Strings(1208),
                        NewUSR.Autorize.Client, NewUSR.Autorize.Login, NewUSR.PersonalInfo.Contract)}, False)
                                    End If

                                    Dim TarifN As String = NewUSR.Billing.Tarif.Name
                                    Dim GroupN As String = NewUSR.Billing.Group.Name
                                    Dim Tarif As Settings.TarifInfo = NewUSR.Billing.Tarif

                                    NewUSR.Billing.NoWaitCash = True
                                    NewUSR.Billing.Tarif = NullTarif
                                    NewUSR.Billing.Group = NullGroup
                                    NewUSR.Billing.FeeDate = Nothing
                                    If NewUSR.Billing._MoneyAccount < 0 Then
                                        Dim _MA As Long = NewUSR.Billing._MoneyAccount
                                        NewUSR.Billing._MoneyAccount = 0
                                        NewUSR.Billing.LastMoneyAccountChanger = CIND.GUID
                                        NewUSR.Billing.MoneyAccount = _MA
                                    Else
                                        If MyCommand.Length > 3 AndAlso MyCommand(3) = 1 Then
                                            Dim MyMoneys As String = ""
                                            MyMoneys = NewUSR.Billing.Money.ToString.Replace(",", ".")
                                            If NewUSR.Billing.Money <> 0 Then
                                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`," &
                                                              "`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " &
                                                                "VALUES ('" & NewUSR.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & MyMoneys & "'," &
                                                                "'" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Strings(175)) &
                                                                "','" & MyMoneys & "','" & EscapeString(If(NewUSR.Billing.MoneyAccount = 0, NewUSR.Autorize.Login, NewUSR.Autorize.ShortGUID)) &
                                                                "',4, '" & NewUSR.Billing.Tarif.GUID & "', 0, '" & MyMoneys & "','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                            End If
                                        Else
                                            If Not IsNothing(Tarif) Then
                                                If Tarif.GUID <> NullTarif.GUID Then
                                                    ProcessInitialBallance(NewUSR, Tarif)
                                                End If
                                            End If
                                        End If
                                    End If

                                    NewUSR.Billing.ChangeTariffInitiator = CIND.GUID
                                    NewUSR.Billing.NoPayWithSetTarif = True
                                    NewUSR.Billing.SetTarif(TarifN, False, False, False, False, False, False, True, True, True, True, False)
                                    NewUSR.Billing.NoPayWithSetTarif = False
                                    NewUSR.Billing.SetGroup(GroupN, False, True, True)

                                    AddInitServicesForClient(NewUSR)

                                    Dim PoolGUIDs As New List(Of Long)
                                    Dim IPFieldGUIDs As New List(Of Long)
                                    For fx As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                                        Dim FieldItem As Settings.Fields = MyParams.FieldsList(fx)
                                        If FieldItem.FieldType = FieldTypeInfo.IP_Address Then
                                            IPFieldGUIDs.Add(FieldItem.GUID)
                                            PoolGUIDs.Add(FieldItem.ParentArray(0))
                                        End If
                                    Next
                                    For uf As Integer = NewUSR.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                        Dim UserField As User.PersonalInfo2.FieldsAndValues = NewUSR.PersonalInfo.Fields(uf)
                                        Dim FieldIndex As Integer = IPFieldGUIDs.IndexOf(UserField.FieldGUID)
                                        If FieldIndex > -1 Then
                                            If UserField.FieldValue.ToString.Length > 0 Then SetPool(UserField.FieldValue, True, PoolGUIDs(FieldIndex))
                                        End If
                                    Next

                                    Dim usercount As Integer = 0
                                    usercount = UsersArray.Count

                                    If MyParams.Activation.USR_LIM > usercount Then
                                        NewUSR.Billing.CreationDate = Now
                                        NewUSR.Billing.LastProcessSubscriptionFee = Now
                                        NewUSR.Billing.RemovedDate = Date.MaxValue

                                        CheckLoginPrefix(NewUSR)
                                        ReadToponyms(Nothing, False)
                                        GetAddressFromComponents(NewUSR, True, True)
                                        UsersArray.Add(NewUSR)
                                        NewUSR.Billing.NeedToUpdateRecomendations = True
                                        NewUSR.Billing.NeedToUpdateSpeedLimits = True

                                        InitUser(NewUSR, True, False, ConnectedTerminal)
                                        ' The row is written whole once the client is made (a block
                                        ' for no money on the way wrote it before his fields were set).
                                        UpdateUserInDB(NewUSR, False, Nothing, False, True)
                                        WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Cashier, CIND.GUID, NewUSR.Autorize.ShortGUID, 0, NewUSR.Autorize.Client, "", "")
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                    Else
                                        SBG.Send(ConnectedTerminal, "ALERT_BAD", New String() {Strings(99) & " " & MyParams.Activation.USR_LIM & " " & Strings(100)}, False)
                                    End If
                                End If
                            End If
                            ConnectedTerminal.GlobalCurUsr.WaiterGUID = 0
                            ConnectedTerminal.GlobalCurUsr.Usr = Nothing
                        Else
                            Dim NewUSR As User = New User(False)
                            Dim Tarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(7))
                            Dim Group As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(MyCommand(8))
                            Dim U1 As User = FindIndexCore.FindUSRindex(MyCommand(2), False, -1, False)
                            Dim U2 As User = FindIndexCore.FindUSRindex2(MyCommand(3), Nothing, False)
                            If IsNothing(U1) And IsNothing(U2) Then
                                If Not IsNothing(Tarif) Then
                                    ProcessInitialBallance(NewUSR, Tarif)
                                End If
                                NewUSR.Billing.ChangeTariffInitiator = CIND.GUID
                                NewUSR.Billing.SetGroup(If(IsNothing(Group), "", Group.Name), False, True, False)
                                NewUSR.Billing.SetTarif(If(IsNothing(Tarif), "", Tarif.Name), False, False, False, False, False, False, True, True, False, False, False)
                            End If

                            If Not IsNothing(U1) Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1178), "ClientName")}, False)
                                Exit Sub
                            End If

                            If Not IsNothing(U2) Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1178), "ClientLogin")}, False)
                                Exit Sub
                            End If

                            For ti As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                If NewUSR.Billing.LinkedToTik2(ti, False) Then
                                    Dim CheckIPUsers As List(Of User) = FindIndexCore.FindUsersFromIP(MyCommand(5), ti, -1)
                                    If CheckIPUsers.Count > 0 Then
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1178), "IP")}, False)
                                        Exit Sub
                                    End If
                                End If
                            Next

                            AddInitServicesForClient(NewUSR)

                            NewUSR.Autorize.Client = MyCommand(2)
                            NewUSR.Autorize.Login = MyCommand(3)
                            NewUSR.Autorize.Pass = MyCommand(4)
                            ' A client the API adds is switched on.
                            NewUSR.Autorize._Enabled = True
                            NewUSR.Autorize.IP_MAC(0).IP = MyCommand(5)
                            NewUSR.Autorize.IP_MAC(0).MAC = MyCommand(6)
                            NewUSR.Autorize.InterfaseName = ""
                            NewUSR.Billing.LastProcessSubscriptionFee = Now
                            NewUSR.Billing.RemovedDate = Date.MaxValue

                            CheckLoginPrefix(NewUSR)
                            ReadToponyms(Nothing, False)
                            GetAddressFromComponents(NewUSR, True, True)
                            UsersArray.Add(NewUSR)

                            NewUSR.Billing.NoWaitCash = False

                            AddToSQLStack("INSERT INTO `last_users` (`user_login`, `shortguid`, `creator_id`, `actiontime`) " &
                                          "VALUES ('" & EscapeString(NewUSR.Autorize.Client) & "', 0, " &
                                          "'" & CIND.GUID & "', " & DateToUNIXtime(Now) & ");", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                            NewUSR.Billing.NeedToUpdateRecomendations = True
                            NewUSR.Billing.NeedToUpdateSpeedLimits = True

                            InitUser(NewUSR, True, False, ConnectedTerminal)
                            CheckUnblock(NewUSR, NewUSR.Billing.DaysInLastMonthWithNegativeBallance2, NewUSR.Billing.DaysInLastMonthWithPositiveBallance2)
                            UpdateUserInDB(NewUSR, False, Nothing, False, True)
                            WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.CashierAPI, CIND.GUID, NewUSR.Autorize.ShortGUID, 0, NewUSR.Autorize.Client, "", "")

                            Dim WBG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                            WBG.ProcessUsersStatesAPI(ConnectedTerminal, False, NewUSR, UsersArray.Count - 1, Nothing)
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    End If
                End If
                Dim ProcessingTime As Single = (Now - CurrentDatetime).TotalSeconds
                Dim LogExcess As String = ""
            End If
        Catch Err As Exception
            ErrorToLog(Err, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), Err.Message & NewLineConst & Err.StackTrace}, False)
        End Try
    End Sub


    Friend Sub Waiter_SET_DB_PARAMS_SHORT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG,
                                          ByVal MyCommand As String())
        Try
            Dim OutputStr As New Text.StringBuilder

            Dim P As Settings = MyParams

            Dim C As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(C) Then
                P.MySQLSrv = MyCommand(1)
                P.MySQL_Port = MyCommand(2)
                P.MySQL_Login = MyCommand(3)
                P.MySQL_Pass = MyCommand(4)
                P.MySQL_DB_Name = MyCommand(5)
                P.MySQL_SSL = MyCommand(6)
                WriteActionLog(InitiatorAction.MySQLRemoteConfigured, InitiatorType.Cashier, C.GUID, 0, 0, "", "", "")
                ReCheckDBconnection = True

                Dim MyDB As New SQL("", False, False, False, True, False, False, False, True, False, 0)
                If Not IsNothing(MyDB) Then
                    If Not MyDB.isConnected Then
                        ConnectDBerrorOnReadUsers = MyDB.SQL_Status
                        WriteToLog("Can`t read data, no conection to DB! (" & MyDB.SQL_Status & ")", False)
                    Else
                        ConnectDBerrorOnReadUsers = ""
                    End If
                End If
            End If
            P = Nothing
        Catch Err As Exception
            ErrorToLog(Err, "", True, False, False)
        End Try
    End Sub

    Friend Sub Waiter_GET_LOGS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG,
                                          ByVal MyCommand As String())
        Try
            Dim LogFile As String = PreparePath(ConfPath & "\Log.txt")

            If File.Exists(LogFile) Then
                Dim fi As New FileInfo(LogFile)
                Dim size As Long = fi.Length
                Dim p As Long = 1048576
                Dim pos As Long = 0
                fi = Nothing

                Dim ii As Integer = 0
                Dim OutputStr As String
                Do
                    If size > p Then
                        pos = size - p
                    Else
                        pos = 1
                    End If

                    OutputStr = ""
                    Using fs As FileStream = File.Open(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Using s As New StreamReader(fs, New UTF8Encoding)
                            fs.Position = pos + 1
                            OutputStr = s.ReadToEnd()
                        End Using
                    End Using


                    If pos > 0 Then
                        Dim Spos As Long = InStr(OutputStr, " || ")
                        If Spos > 0 Then
                            Spos = InStrRev(OutputStr, NewLineConst, Spos)
                            If Spos > 0 Then OutputStr = OutputStr.Remove(0, Spos + NewLineConst.Length - 1)
                        End If
                    End If

                    If OutputStr.Length < p * 0.3 And ii < 5 Then

                    Else
                        Exit Do
                    End If

                    p = p * 1.5
                    ii += 1
                Loop

                Dim m As New MemoryStream
                Dim ce As Encoding = New UTF8Encoding(False)
                Dim writer As XmlTextWriter = New XmlTextWriter(m, ce)
                writer.WriteStartDocument()
                writer.Formatting = System.Xml.Formatting.None
                writer.Indentation = 0
                writer.WriteStartElement("Files")
                writer.WriteRaw(SLC3.GetFileXMLstring(OutputStr))
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Flush()

                Dim m2 As New MemoryStream
                Dim LogZip = New ZipFile
                LogZip.UseUnicodeAsNecessary = True
                LogZip.CompressionLevel = Ionic.Zlib.CompressionLevel.Default
                LogZip.AddEntry("Lans.xml", m.ToArray)
                LogZip.Save(m2)
                m2.Flush()
                LogZip = Nothing

                WBG.Send(ConnectedTerminal, "WAITER" & BreakChar & MyCommand(1) & BreakChar & GenerateBASE64_2byte(m2.ToArray), True)
            End If
        Catch Err As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & BreakChar & MyCommand(1) & BreakChar & "", False)
            ErrorToLog(Err, "", False, False, False)
        End Try
    End Sub

    Friend Sub Waiter_GET_LAN_LIST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG,
                                          ByVal MyCommand As String())
        Try
            Dim N As Settings.LanListInfo = FindIndexCore.FindLanIndexFromGUID2(MyCommand(2))
            If Not IsNothing(N) Then
                Dim m As New MemoryStream
                Dim ce As Encoding = New UTF8Encoding(False)
                Dim writer As XmlTextWriter = New XmlTextWriter(m, ce)
                writer.WriteStartDocument()
                writer.Formatting = System.Xml.Formatting.None
                writer.Indentation = 0
                writer.WriteStartElement("Lans")
                writer.WriteRaw(SLC3.GetLanListXMLstring(N, False) & NewLineConst)
                writer.WriteEndElement()
                writer.WriteEndDocument()
                writer.Flush()

                Dim m2 As New MemoryStream
                Dim LanZip = New ZipFile
                LanZip.UseUnicodeAsNecessary = True
                LanZip.CompressionLevel = Ionic.Zlib.CompressionLevel.Default
                LanZip.AddEntry("Lans.xml", m.ToArray)
                LanZip.Save(m2)
                m2.Flush()
                LanZip = Nothing

                WBG.Send(ConnectedTerminal, "WAITER" & BreakChar & MyCommand(1) & BreakChar & GenerateBASE64_2byte(m2.ToArray), True)
            End If
        Catch Err As Exception
            ErrorToLog(Err, "", False, False, False)
        End Try
    End Sub

    Friend Sub Waiter_KICK_CASHIER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG,
                                          ByVal MyCommand As String())
        Try
            Dim WClient As New MyWebClient
            Try
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
                ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptAllCertifications
            Catch ex As Exception
            End Try
            Dim LostConnectURL As String = MyParams.HTTP_Back & "kassa/api.php?action=CASHIER_KICK&secret=" & MyParams.MikroBILL_Secret & "&value=" & MyCommand(1).Substring(4)
            Try
                Dim str As String = WClient.DownloadMyString(LostConnectURL, 10000)
                Dim ErrStr As String = ""
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                Try
                    If MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.OpenSSL Or MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.HTTP Then
                        LostConnectURL = LostConnectURL.Replace("https://", "http://")
                        WClient.DownloadMyString(LostConnectURL, 10000)
                    End If
                Catch ex2 As Exception
                    ErrorToLog(ex2, "", False, False, False)
                End Try
            End Try

            Dim KickResult As String = ""
        Catch Err As Exception
            ErrorToLog(Err, "", False, False, False)
        End Try
    End Sub

    Friend Sub Waiter_GET_CORE_FILE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal WBG As Waiter_BG,
        ByVal MyCommand As String())
        Try
            If File.Exists(PreparePath(ConfPath & "\MikroREMOTE.zip")) Then
                Try
                    ConnectedTerminal.Tclient.GetStream.Close()
                Catch ex As Exception
                End Try
                Try
                    ConnectedTerminal.Tclient.Close()
                Catch ex As Exception

                End Try
                Exit Sub
            Else
                Dim _ACmdB As New Settings.ConnectedTerminalInfo.ActionCommand("ALERT_BAD" & BreakChar & "Can`t load plugin: file not found!",
                            Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(_ACmdB) Then
                    ConnectedTerminal.CMD_Stack.Add(_ACmdB)
                End If

                Dim _ACmdF As New Settings.ConnectedTerminalInfo.ActionCommand("CORE_FILE" & BreakChar & "" & BreakChar & "",
                            Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                If Not IsNothing(_ACmdF) Then
                    ConnectedTerminal.CMD_Stack.Add(_ACmdF)
                End If
            End If
        Catch Err As Exception
            ErrorToLog(Err, "", False, False, False)
        End Try
    End Sub

End Module
End Namespace
