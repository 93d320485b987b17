Imports System.Data.Common
Imports Ionic.Zip
Imports Ionic.Zlib
Imports MikroBILL.Settings
Imports MikroBILL.Core_Base
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Text
Imports System.Diagnostics
Imports System.Xml
Imports System.Net
Imports System.Net.Security
Imports System.Runtime.InteropServices.RuntimeInformation
Imports System.Runtime.InteropServices.OSPlatform
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    '''  Добавляет нового абонента
    ''' </summary>
    Friend Sub Service_ADD_USER(ByVal ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then

                If Not CheckWaiter(CLng(MyCommand(1)), CIND) Then
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                    Exit Sub
                End If

                Dim starttime As Date = Now
                Dim ExecTime As Single
                Dim PostfixCMD As String

                If Not IsNothing(CIND) Then

                    If CIND.CheckPermission(CashierPermission.CreateClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ConnectedTerminal.GlobalCurUsr.Usr = Nothing
                            ConnectedTerminal.GlobalCurUsr.WaiterGUID = 0
                            Dim Usr As User = SLC2.GetUserFromXML(MyCommand(2), True)
                            Dim IpIndex As Integer
                            For IpIndex = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                If Usr.Autorize.IP_MAC(IpIndex).CreationDate = Nothing Then Usr.Autorize.IP_MAC(IpIndex).CreationDate = Now
                            Next
                            If Not IsNothing(Usr) Then
                                Dim ClientExistsByShortGUID As User = FindIndexCore.FindUSRindexFromShortGUID(Usr.Autorize.ShortGUID, 0, Nothing, -1)
                                If IsNothing(ClientExistsByShortGUID) Then
                                    Dim ClientExistsByLogin As User = FindIndexCore.FindUSRindexH(Usr.Autorize.Client, False, -1, False)
                                    Dim ClientExistsByLoginPassH As User = FindIndexCore.FindUSRindex2I(Usr.Autorize.LoginIntHash, UsersArray, False, 0, -1, -1, Nothing)
                                    Dim ClientExistsByContract As User = FindIndexCore.FindUSRIndexFromContractI(Usr.PersonalInfo.ContractNumber)
                                    Dim ChangeCredentials As Boolean = False
                                    If Not IsNothing(ClientExistsByLogin) Then
                                        ChangeCredentials = True
                                        Dim FreeCredentials As String() = Core_Base.GetFirstLogin(0, Nothing)
                                        If FreeCredentials(0).Length = 0 Then FreeCredentials(0) = GetRandomString(8, MyParams.EtalonChars)
                                        Usr.Autorize.Client = FreeCredentials(0)
                                    End If
                                    If Not IsNothing(ClientExistsByLoginPassH) Then
                                        ChangeCredentials = True
                                        Dim FreeCredentials As String() = Core_Base.GetFirstLogin(0, Nothing)
                                        If FreeCredentials(1).Length = 0 Then FreeCredentials(1) = GetRandomString(8, MyParams.EtalonChars)
                                        Usr.Autorize.Login = FreeCredentials(1)
                                    End If
                                    If Not IsNothing(ClientExistsByContract) Then
                                        ChangeCredentials = True
                                        Dim FreeContractNumber As String = CStr(Core_Base.GetFirstFreeContract(True, 0))
                                        Usr.PersonalInfo.Contract = FreeContractNumber
                                    End If
                                    If Not (MyCommand.Length > 3 AndAlso MyCommand(3) = "1") Then
                                        If ChangeCredentials Then
                                            SBG.Send(ConnectedTerminal, "ALERT_GOOD", String.Format(Core_Base.Strings(1208), Usr.Autorize.Client, Usr.Autorize.Login, Usr.PersonalInfo.Contract))
                                        End If
                                    End If
                                    Dim TariffToReplace As String = Usr.Billing.Tarif.Name
                                    Dim GroupToReplace As String = Usr.Billing.Group.Name
                                    Dim TarifInfoToReplace As TarifInfo = Usr.Billing.Tarif

                                    Usr.Billing.NoWaitCash = True
                                    Usr.Billing.Tarif = NullTarif
                                    Usr.Billing.Group = NullGroup
                                    Usr.Billing.FeeDate = Nothing
                                    If Usr.Billing._MoneyAccount < 0 Then
                                        Dim MoneyAccount As Long = Usr.Billing._MoneyAccount
                                        Usr.Billing._MoneyAccount = 0
                                        Usr.Billing.LastMoneyAccountChanger = CIND.GUID
                                        Usr.Billing.MoneyAccount = MoneyAccount
                                    Else
                                        If MyCommand.Length > 3 Then
                                            If CDbl(MyCommand(3)) = 1 Then
                                                Dim SQLVal As String = ""
                                                SQLVal = Usr.Billing.Money.ToString.Replace(",", ".")
                                                If Usr.Billing.Money <> 0 Then

                                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES " & _
                                                            "('" & CStr(Usr.Autorize.MoneyAccountOrShortGUID) & "','" & CStr(DateToUNIXtime2(Now)) & "', '" & SQLVal & "','" & MyParams.CurrencyName & "','" & Core_Base.Strings(175) & "','" & SQLVal & "'," & _
                                                            "'" & EscapeString(CStr(If(Usr.Billing.MoneyAccount = 0, Usr.Autorize.Login, Usr.Autorize.ShortGUID))) & "',4, '" & CStr(Usr.Billing.Tarif.GUID) & "', 0, '" & SQLVal & "','',0);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                                End If
                                            Else
                                                If Not IsNothing(TarifInfoToReplace) Then
                                                    If TarifInfoToReplace.GUID <> NullTarif.GUID Then
                                                        Core_Base.ProcessInitialBallance(Usr, TarifInfoToReplace)
                                                    End If
                                                End If
                                            End If
                                        Else
                                            If Not IsNothing(TarifInfoToReplace) Then
                                                If TarifInfoToReplace.GUID <> NullTarif.GUID Then
                                                    Core_Base.ProcessInitialBallance(Usr, TarifInfoToReplace)
                                                End If
                                            End If
                                        End If
                                    End If
                                    Usr.Billing.ChangeTariffInitiator = CIND.GUID
                                    Usr.Billing.NoPayWithSetTarif = True
                                    Usr.Billing.SetTarif(TariffToReplace, False, False, False, False, False, False, True, True, True, True, False)
                                    Usr.Billing.NoPayWithSetTarif = False
                                    Usr.Billing.SetGroup(GroupToReplace, False, True, True)
                                    AddInitServicesForClient(Usr)
                                    Dim UsrFieldsNames As New List(Of Long)
                                    Dim UsrFieldsValues As New List(Of Long)
                                    Dim FieldsIT As Fields
                                    Dim zz As Integer
                                    For zz = MyParams.FieldsList.Count - 1 To 0 Step -1
                                        FieldsIT = MyParams.FieldsList(zz)
                                        If FieldsIT.FieldType = FieldTypeInfo.IP_Address Then
                                            UsrFieldsValues.Add(FieldsIT.GUID)
                                            UsrFieldsNames.Add(CLng(FieldsIT.ParentArray(0)))
                                        End If
                                    Next
                                    Dim j As Integer
                                    For j = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                        Dim PI2 As User.PersonalInfo2.FieldsAndValues = Usr.PersonalInfo.Fields(j)
                                        Dim IPPoolIndex As Integer = UsrFieldsValues.IndexOf(PI2.FieldGUID)
                                        If IPPoolIndex > -1 Then
                                            If PI2.FieldValue.ToString.Length > 0 Then
                                                SetPool(CStr(PI2.FieldValue), True, UsrFieldsNames(IPPoolIndex))
                                            End If
                                        End If
                                    Next
                                    Dim TotalUSRLimit As Integer = 0
                                    TotalUSRLimit = UsersArray.Count
                                    If MyParams.Activation.USR_LIM <= TotalUSRLimit Then
                                        SBG.Send(ConnectedTerminal, "ALERT_BAD", Core_Base.Strings(99) & " " & CStr(MyParams.Activation.USR_LIM) & " " & Core_Base.Strings(100))
                                    Else
                                        Usr.Billing.CreationDate = Now
                                        Usr.Billing.LastProcessSubscriptionFee = Now

                                        Usr.Billing.RemovedDate = Date.MaxValue
                                        CheckLoginPrefix(Usr)
                                        Core_Base.ReadToponyms(Nothing, False)
                                        Core_Base.GetAddressFromComponents(Usr, True, True)
                                        Dim Result As Boolean = Core_Base.CleanUserAndAdd(Usr, False)
                                        If Result Then
                                            Usr.Billing.NeedToUpdateRecomendations = True
                                            Usr.Billing.NeedToUpdateSpeedLimits = True
                                            Core_Base.InitUser(Usr, True, False, ConnectedTerminal)
                                            WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Cashier, CIND.GUID, Usr.Autorize.ShortGUID, 0, Usr.Autorize.Client, "", "")
                                        End If
                                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                                    End If

                                End If
                            End If
                            ConnectedTerminal.GlobalCurUsr.WaiterGUID = 0
                            ConnectedTerminal.GlobalCurUsr.Usr = Nothing
                        Else
                            Dim NewUsr As New User(False)
                            Dim TInfo As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(CLng(MyCommand(7)))
                            Dim GInfo As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(CLng(MyCommand(8)))
                            Dim User0 As User = FindIndexCore.FindUSRindex(MyCommand(2), False, -1, False, -1)
                            Dim User1 As User = FindIndexCore.FindUSRindex2(MyCommand(3), Nothing, False, -1, False)
                            If IsNothing(User0) And IsNothing(User1) Then
                                If Not IsNothing(TInfo) Then
                                    Core_Base.ProcessInitialBallance(NewUsr, TInfo)
                                End If
                                NewUsr.Billing.ChangeTariffInitiator = CIND.GUID
                                NewUsr.Billing.SetGroup(MyCommand(8), False, True, False)
                                NewUsr.Billing.SetTarif(MyCommand(7), False, False, False, False, False, False, True, True, False, False, False)

                            End If
                            If Not IsNothing(User0) Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Core_Base.Strings(1178), "ClientName"))
                            ElseIf Not IsNothing(User1) Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Core_Base.Strings(1178), "ClientLogin"))
                            Else
                                Dim j As Integer
                                For j = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    If NewUsr.Billing.LinkedToTik2(j, False) Then
                                        Dim checkforuser As List(Of User) = FindIndexCore.FindUsersFromIP(MyCommand(5), j, -1)
                                        If checkforuser.Count > 0 Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Core_Base.Strings(1178), "IP"))
                                            Exit Sub
                                        End If
                                    End If
                                Next

                                AddInitServicesForClient(NewUsr)
                                NewUsr.Autorize.Client = MyCommand(2)
                                NewUsr.Autorize.Login = MyCommand(3)
                                NewUsr.Autorize.Pass = MyCommand(4)
                                NewUsr.Autorize.IP_MAC(0).IP = MyCommand(5)
                                NewUsr.Autorize.IP_MAC(0).MAC = MyCommand(6)
                                NewUsr.Billing.LastProcessSubscriptionFee = Now
                                NewUsr.Billing.RemovedDate = Date.MaxValue
                                CheckLoginPrefix(NewUsr)

                                Core_Base.ReadToponyms(Nothing, False)
                                Core_Base.GetAddressFromComponents(NewUsr, True, True)
                                Dim Result As Boolean = Core_Base.CleanUserAndAdd(NewUsr, False)
                                If Result Then
                                    NewUsr.Billing.NoWaitCash = False
                                    AddToSQLStack("INSERT INTO `last_users` (`user_login`, `shortguid`, `creator_id`, `actiontime`) VALUES " &
                                                  "('" & Core_Base.EscapeString(NewUsr.Autorize.Client) & "', 0, '" & CStr(CIND.GUID) & "', " & CStr(DateToUNIXtime(Now)) & ");", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)

                                    NewUsr.Billing.NeedToUpdateRecomendations = True
                                    NewUsr.Billing.NeedToUpdateSpeedLimits = True
                                    Core_Base.InitUser(NewUsr, True, False, ConnectedTerminal)

                                    If Not NewUsr.Billing.StatusON Then
                                        Core_Base.AddCheckUnblock(NewUsr)
                                    End If

                                    WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.CashierAPI, CIND.GUID, NewUsr.Autorize.ShortGUID, 0, NewUsr.Autorize.Client, "", "")

                                    Dim WaiterClass As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                                    WaiterClass.ProcessUsersStatesAPI(ConnectedTerminal, False, NewUsr, Core_Base.UsersArray.Count - 1, Nothing, False)
                                End If
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin))
                        End If
                    End If

                    ExecTime = (Now - starttime).TotalSeconds
                    PostfixCMD = ""
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Отрабатывает принятый запрос от касирской программы на обновление установок БД
    ''' </summary>
    ''' <param name="ConnectedTerminal">снаряд - абстракция соединения</param>
    ''' <param name="WBG">Фоновый процесс для обработки заявок</param>
    ''' <param name="MyCommand">Принятая от машины команда для обработки</param>
    Friend Sub Waiter_SET_DB_PARAMS_SHORT(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, ByVal MyCommand As String())
        Try
            Dim sb As New StringBuilder
            Dim MyParams As Settings = Core_Base.MyParams
            Dim CIND As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(CIND) Then
                MyParams.MySQLSrv = MyCommand(1)
                MyParams.MySQL_Port = CInt(MyCommand(2))
                MyParams.MySQL_Login = MyCommand(3)
                MyParams.MySQL_Pass = MyCommand(4)
                MyParams.MySQL_DB_Name = MyCommand(5)
                MyParams.MySQL_SSL = CBool(MyCommand(6))

                Core_Base.MyParams.NeedToSync_Config_DbPref = True

                WriteActionLog(InitiatorAction.MySQLRemoteConfigured, InitiatorType.Cashier, CIND.GUID, 0, 0, "", "", "")

                Core_Base.ReCheckDBconnection = True
                Core_Base.CheckDBVer = True
                Dim SQL2 As New SQL("", False, False, False, True, False, False, False, True, False, 0)
                If Not IsNothing(SQL2) Then
                    If Not SQL2.isConnected Then
                        Core_Base.ConnectDBerrorOnReadUsers = SQL2.SQL_Status
                        Core_Base.WriteToLog("Can`t read data, no conection to DB! (" & SQL2.SQL_Status & ")", False)
                        Exit Sub
                    Else
                        Core_Base.ConnectDBerrorOnReadUsers = ""
                    End If
                End If

            End If

            MyParams = Nothing
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Function GetLogFromFile(FileName As String, LogSize As Long) As String
        Try
            FileName = PreparePath(FileName)
            If System.IO.File.Exists(FileName) Then
                Dim Fin As New FileInfo(FileName)
                Dim FileSize As Long = Fin.Length
                Dim LogFileSize As Long = LogSize
                Dim FilePosition As Long = 0
                Fin = Nothing
                Dim RetryCount As Integer = 0
                Dim LogStr As String
                Do
                    If FileSize > LogFileSize Then
                        FilePosition = FileSize - LogFileSize
                    Else
                        FilePosition = 1
                    End If
                    LogStr = ""
                    Using DataFs As IO.FileStream = IO.File.Open(FileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                        Using DataStreamReader As New IO.StreamReader(DataFs, New System.Text.UTF8Encoding())
                            DataFs.Position = FilePosition + 1
                            LogStr = DataStreamReader.ReadToEnd()
                        End Using
                    End Using
                    If FilePosition > 0 Then
                        Dim FirstLineStartPosition As Long = InStr(LogStr, " || ")
                        If FirstLineStartPosition > 0 Then
                            FirstLineStartPosition = InStrRev(LogStr, NewLineConst, CInt(FirstLineStartPosition))
                            If FirstLineStartPosition > 0 Then
                                LogStr = LogStr.Remove(0, CInt(FirstLineStartPosition + NewLineConst.Length - 1))
                            End If
                        End If
                    End If
                    If LogStr.Length < LogFileSize * 0.3 And RetryCount < 5 Then

                    Else
                        Exit Do
                    End If
                    LogFileSize = CLng(LogFileSize * 1.5)
                    RetryCount += 1
                Loop
                Return LogStr
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


    Friend Sub Waiter_GET_LOGS(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, ByVal MyCommand As String())
        Try
            Dim Logsize As Long = 1024 * 1024
            Dim cLog As String = GetLogFromFile(core_base.ConfPath & "\Log.txt", Logsize)
            If cLog.Length < Logsize * 0.95 Then
                cLog = GetLogFromFile(core_base.ConfPath & "\Log.txt_old.txt", Logsize - cLog.Length) & Environment.NewLine & cLog
            End If
            Dim z As ZipFile
            Dim MS As New MemoryStream
            Dim MyEncode As Encoding = New System.Text.UTF8Encoding(False)
            Dim XMLWriter As XmlTextWriter = New XmlTextWriter(MS, MyEncode)
            XMLWriter.WriteStartDocument()
            XMLWriter.Formatting = System.Xml.Formatting.None
            XMLWriter.Indentation = 0
            XMLWriter.WriteStartElement("Files")
            XMLWriter.WriteRaw(SLC3.GetFileXMLstring(cLog))
            XMLWriter.WriteEndElement()
            XMLWriter.WriteEndDocument()
            XMLWriter.Flush()

            Dim MS2 As New MemoryStream
            z = New ZipFile
            z.UseUnicodeAsNecessary = True
            z.CompressionLevel = CompressionLevel.BestCompression
            z.AddEntry("Lans.xml", MS.ToArray)
            z.Save(MS2)
            MS2.Flush()
            z = Nothing
            WBG.Send(ConnectedTerminal, "WAITER" & vbSnv & MyCommand(1) & vbSnv & GenerateBASE64_2byte(MS2.ToArray), True, Nothing, Nothing)
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & vbSnv & MyCommand(1) & vbSnv, False, Nothing, Nothing)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Дает лист лан из ланзаданной группы
    ''' </summary>
    Friend Sub Waiter_GET_LAN_LIST(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, ByVal MyCommand As String())
        Try
            Dim LanInfo As LanListInfo = FindIndexCore.FindLanIndexFromGUID2(CLng(MyCommand(2)))
            If Not IsNothing(LanInfo) Then

                Dim z As ZipFile
                Dim MS As New MemoryStream
                Dim MyEncode As Encoding = New System.Text.UTF8Encoding(False)
                Dim XMLWriter As XmlTextWriter = New XmlTextWriter(MS, MyEncode)
                XMLWriter.WriteStartDocument()
                XMLWriter.Formatting = System.Xml.Formatting.None
                XMLWriter.Indentation = 0
                XMLWriter.WriteStartElement("Lans")
                XMLWriter.WriteRaw(SLC3.GetLanListXMLstring(LanInfo, False) & NewLineConst)
                XMLWriter.WriteEndElement()
                XMLWriter.WriteEndDocument()
                XMLWriter.Flush()

                Dim MS2 As New MemoryStream
                z = New ZipFile()
                z.UseUnicodeAsNecessary = True
                z.CompressionLevel = CompressionLevel.BestCompression
                z.AddEntry("Lans.xml", MS.ToArray)
                z.Save(MS2)
                MS2.Flush()
                z = Nothing
                WBG.Send(ConnectedTerminal, "WAITER" & vbSnv & MyCommand(1) & vbSnv & GenerateBASE64_2byte(MS2.ToArray), True, Nothing, Nothing)
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Попытка выкинуть кассира из IDE при удалении на сайте
    ''' </summary>
    Friend Sub Waiter_KICK_CASHIER(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, ByVal MyCommand As String())
        Try
            Dim MyWC As New MyWebClient
            Dim Link As String
            Dim Result As String
            Try
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf AcceptAllCertifications)
            Catch ex As Exception

            End Try
            Link = MyParams.HTTP_Back & "kassa/api.php?action=CASHIER_KICK&secret=" & MyParams.MikroBILL_Secret & "&value=" & MyCommand(1).Substring(4)
            Try
                Result = MyWC.DownloadMyString(Link, 10000)
                Result = ""
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                Try
                    If MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.OpenSSL Or MyParams.HTTPS_CertType = HTTPS_CertTypeInfo.HTTP Then
                        Link = Link.Replace("https://", "http://")
                        Result = MyWC.DownloadMyString(Link, 10000)
                    End If
                Catch ex1 As Exception
                    ErrorToLog(ex1, "", False, False, False)
                End Try
            End Try
            Result = ""
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Запрос ядра для пользователя панели
    ''' </summary>
    Friend Sub Waiter_GET_CORE_FILE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, ByVal MyCommand As String())
        Try
            If IO.File.Exists(PreparePath(ConfPath & "\MikroREMOTE.zip")) Then
                Try
                    ConnectedTerminal.Tclient.GetStream.Close()
                Catch ex As Exception

                End Try
                Try
                    ConnectedTerminal.Tclient.Close()
                Catch ex As Exception

                End Try
            Else
                Dim AddReconnectCMD As New ConnectedTerminalInfo.ActionCommand("ALERT_BAD" & vbSnv & "Can`t load plugin: file not found!", ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(AddReconnectCMD) Then
                    ConnectedTerminal.CMD_Stack.Add(AddReconnectCMD)
                End If
                Dim ReconnectCMD2 As New ConnectedTerminalInfo.ActionCommand("CORE_FILE" & vbSnv & vbSnv, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                If Not IsNothing(ReconnectCMD2) Then
                    ConnectedTerminal.CMD_Stack.Add(ReconnectCMD2)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


End Module
End Namespace
