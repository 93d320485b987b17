Imports ZentaLia.Settings
Imports MikroTikHostSpot
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.ServiceModel
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml
Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Waiter_REMOVE_TARIF(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                    ByVal WBG As Waiter_BG,
                                    ByVal MyCommand() As String)
        Try
            Dim CI As CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(CI) Then Exit Sub
            If Not CI.CheckPermission(CashierPermission.ProcessTarifs) Then
                Exit Sub
            End If
            For I As Integer = 1 To MyCommand.Length - If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 2, 1)
                Dim ND As TarifInfo
                If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    ND = FindTarifIndexFromGUID(MyCommand(I))
                Else
                    ND = FindTarifIndexFromGUID(MyCommand(I + 1))
                End If
                If Not IsNothing(ND) Then
                    Dim UBound As Integer = UsersArray.Count - 1
                    For U As Integer = UBound To 0 Step -1
                        Dim CUsr As User = UsersArray(U)
                        If CUsr.Billing.Tarif.GUID = ND.GUID Then
                            CUsr.Billing.ChangeTariffInitiator = CI.GUID
                            CUsr.Billing.SetTarif("", False, False,,,,,,, True)
                        End If
                    Next

                    Dim UBound2 As Integer = RemovedUsers.Count - 1
                    For U As Integer = UBound2 To 0 Step -1
                        If RemovedUsers(U).Billing.Tarif.GUID = ND.GUID Then
                            RemovedUsers(U).Billing.ChangeTariffInitiator = CI.GUID
                            RemovedUsers(U).Billing.SetTarif("", False, False,,,,,,, True)
                        End If
                    Next
                    WriteActionLog(InitiatorAction.TariffRemove, If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.BillingTerminal, InitiatorType.Cashier), CI.GUID, ND.GUID, 0, ND.Name)
                    AddToSQLStack("DELETE FROM `tarifs` WHERE `tarif_guid` = " & ND.GUID & ";" & NewLineConst)
                    MyParams.Tarifs.Remove(ND)
                    NeedToResend_Tarifs = True
                    WBG.Send(ConnectedTerminal, ZB_OK & MyCommand(1) & ZB & True, True)
                Else
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB & "Tarif not found!", True)
                End If
            Next
            BG_Worker.CalculateLimits()
            For C2 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim TM As MikroTikObjects = MyParams.MTikObjects(C2)
                If Not IsNothing(TM.MT_Sync) Then
                    If TM.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then
                        TM.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                    End If
                    If TM.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                        TM.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                    End If
                    TM.NeedToSync = True
                End If
            Next
        Catch EX As Exception
            ErrorToLog(EX)
        End Try
    End Sub

    Friend Sub Waiter_REMOVE_GROUP(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                    ByVal WBG As Waiter_BG,
                                    ByVal MyCommand() As String)
        Try
            Dim CI As CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(CI) Then Exit Sub
            If Not CI.CheckPermission(CashierPermission.ProcessGroups) Then
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB & String.Format(Strings(1125), CI.CashierLogin), False)
                Exit Sub
            End If
            For I As Integer = 1 To MyCommand.Length - If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 2, 1)
                Dim GI As GroupInfo
                If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    GI = FindGroupIndexFromGUID(MyCommand(I))
                Else
                    GI = FindGroupIndexFromGUID(MyCommand(I + 1))
                End If
                If Not IsNothing(GI) Then
                    Dim UBound As Integer = UsersArray.Count - 1
                    For U As Integer = UBound To 0 Step -1
                        Dim CUsr As User = UsersArray(U)
                        If CUsr.Billing.Group.GUID = GI.GUID Then CUsr.Billing.Group = NullGroup
                    Next

                    Dim UBound2 As Integer = RemovedUsers.Count - 1
                    For U As Integer = UBound2 To 0 Step -1
                        If RemovedUsers(U).Billing.Group.GUID = GI.GUID Then RemovedUsers(U).Billing.Group = NullGroup
                    Next
                    WriteActionLog(InitiatorAction.GroupRemove, InitiatorType.Cashier, CI.GUID, GI.GUID, 0, GI.Name)
                    AddToSQLStack("DELETE FROM `groups` WHERE `group_guid` = " & GI.GUID & ";" & NewLineConst)
                    MyParams.Groups.Remove(GI)
                    WBG.Send(ConnectedTerminal, ZB_OK & MyCommand(1) & ZB & True, True)
                Else
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB & "Group not found!", False)
                End If
            Next
            NeedToResend_Groups = True
            For C2 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                Dim TM As MikroTikObjects = MyParams.MTikObjects(C2)
                If Not IsNothing(TM.MT_Sync) Then
                    If TM.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then
                        TM.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                    End If
                    If TM.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                        TM.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                    End If
                    TM.NeedToSync = True
                End If
            Next
        Catch EX As Exception
            ErrorToLog(EX)
        End Try
    End Sub

    Friend Sub Waiter_REPROCESS_SMS_PAYS(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                   ByVal WBG As Waiter_BG,
                                   ByVal MyCommand() As String)
        Dim MySQLClass As SQL = Nothing
        Try
            MySQLClass = New SQL
            If Not MySQLClass.isConnected Then
                WBG.Send(ConnectedTerminal, ZB_ALERT_BAD & "#STRINGS_770#", False)
            Else
                Dim R As New SMS_BG_Read
                For I As Integer = 1 To MyCommand.Length - 1
                    If Not IsNumeric(MyCommand(I)) Then Continue For
                    Dim MyData As List(Of Object()) = MySQLClass.ReadSQLQuery("SELECT `sms_text`, `sender` FROM `smspay_log` WHERE `id` = " & MyCommand(I))
                    Dim SMS_Info As SMS_BG_Read.SMS_INFO
                    If MyData.Count > 0 Then
                        SMS_Info = New SMS_BG_Read.SMS_INFO(MyData(0)(0), Now, -1, MyData(0)(1), "", 0)
                        R.ProcessSms(SMS_Info, MyCommand(I), MySQLClass)
                    End If
                Next
                R = Nothing
            End If
        Catch EX As Exception
            ErrorToLog(EX)
        Finally
            If Not IsNothing(MySQLClass) Then MySQLClass.ConnectionClose()
            MySQLClass = Nothing
        End Try
    End Sub

    Friend Sub Waiter_REPROCESS_EMAIL_PAYS(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                   ByVal WBG As Waiter_BG,
                                   ByVal MyCommand() As String)
        Dim MySQLClass As SQL = Nothing
        Try
            MySQLClass = New SQL
            If Not MySQLClass.isConnected Then
                WBG.Send(ConnectedTerminal, ZB_ALERT_BAD & "#STRINGS_770#", False)
            Else
                Dim R As New Mail_BG
                For I As Integer = 1 To MyCommand.Length - 1
                    If IsNothing(MyCommand(I)) Then
                        Continue For
                    End If
                    If Not IsNumeric(MyCommand(I)) Then
                        Continue For
                    End If
                    Dim MyData As List(Of Object()) = MySQLClass.ReadSQLQuery("SELECT `email_text` FROM `emailpay_log` WHERE `id` = " & MyCommand(I))
                    If MyData.Count > 0 Then
                        R.ProcessMail(MyData(0)(0), MyCommand(I))
                    End If
                Next
                R = Nothing
            End If
        Catch EX As Exception
            ErrorToLog(EX)
        Finally
            If Not IsNothing(MySQLClass) Then MySQLClass.ConnectionClose()
            MySQLClass = Nothing
        End Try
    End Sub

    Friend Sub Waiter_CHECK_EMAIL_READ(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                        ByVal WBG As Waiter_BG,
                                        ByVal MyCommand() As String)
        Try
            Using pop3Client As New OpenPop.Pop3.Pop3Client
            Dim EM As String = MyCommand(2)
            Dim Pass As String = MyCommand(3)
            Dim Port As Integer = MyCommand(4)
            Dim Host As String = MyCommand(5)
            Dim UseSSL As Boolean = MyCommand(6)
            pop3Client.Connect(Host, Port, UseSSL)
            pop3Client.Authenticate(EM, Pass)
            If pop3Client.Connected Then
                WBG.Send(ConnectedTerminal, ZB_OK & MyCommand(1), True)
            Else
                WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB, True)
            End If
            End Using
        Catch EX As Exception
            WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB & EX.Message, True)
        End Try
    End Sub
    Friend Sub Waiter_INSTALL_WINACME(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                        ByVal WBG As Waiter_BG,
                                        ByVal MyCommand() As String)
        Try

            If IsWin Then
                Try
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Dim webClient As New System.Net.WebClient
                AddHandler webClient.DownloadProgressChanged, AddressOf WBG.WC_DownloadProgressChanged
                AddHandler webClient.DownloadFileCompleted, AddressOf WBG.WC_DownloadFileCompleted
                Randomize()
                WBG.LastDownloadedFile = PreparePath(System.IO.Path.GetTempPath.TrimEnd(PathDelemiter) & "\" & GetRandomString(7, WBG.CharsToLogin) & ".zip")
                webClient.DownloadFileAsync(New Uri("https://downloads.example/files/winacme.zip"), WBG.LastDownloadedFile)
            Else
                MyParams.EmailsForACME = MyCommand(2)
                Core_Win.UnixShell("wget -O - https://get.acme.sh | sh")
                Core_Win.UnixShell("source ~/.bashrc")
                Core_Win.UnixShell("acme.sh --register-account -m '" & Replace(MyParams.EmailsForACME, "'", "'\''") & "'")

                Dim NTMACSM As New Threading.Thread(AddressOf UpdateTelegramHooks)
                NTMACSM.Start()

                WBG.Send(ConnectedTerminal, ZB_OK & MyCommand(1) & ZB & "1", True)
            End If
        Catch EX As Exception
            WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB & EX.Message, False)
        End Try
    End Sub

    Friend Sub Waiter_ADD_SMS_CARD(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                    ByVal WBG As Waiter_BG,
                                    ByVal MyCommand() As String)
        Try
            If MyCommand.Length <= 1 Then Exit Sub
            Dim CI As CashierInfo = ConnectedTerminal.ParentCashier
            Dim XMLDocument As New XmlDocument
            XMLDocument.LoadXml(MyCommand(1))
            Dim SMS As SMSCardsInfo = SLC2.GetSMScardFromXML(XMLDocument.FirstChild)
            If Not IsNothing(SMS) Then
                Dim prevSMSCARD As SMSCardsInfo = FindSMSCardIndexFromGUID(SMS.GUID)
                If IsNothing(prevSMSCARD) Then
                    WriteActionLog(InitiatorAction.SMScardAdd, InitiatorType.Cashier, CI.GUID, SMS.GUID, 0, SMS.Name)
                    MyParams.SMSCards.Add(SMS)
                Else
                    WriteActionLog(InitiatorAction.SMScardEdit, InitiatorType.Cashier, CI.GUID, SMS.GUID, 0, SMS.Name)
                    MyParams.SMSCards(MyParams.SMSCards.IndexOf(prevSMSCARD)) = SMS
                End If
                If SMS.CardType = SMScard.TelegramBot Then

                    Try
                        WriteWEBConfig()
                        UpdateTelegramHook(SMS)
                    Catch ex As Exception
                        ErrorToLog(ex, , True)
                    End Try
                End If
            End If
        Catch EX As Exception
            ErrorToLog(EX, , True)
        End Try
    End Sub

    Friend Sub Waiter_SEND_TEST_TELEGRAM(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                            ByVal WBG As Waiter_BG,
                                            ByVal MyCommand() As String)
        Try
            Dim BToken As String = MyCommand(2)
            Dim WC As New MyWebClient
            Try
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
                ServicePointManager.Expect100Continue = True
            Catch
                'Ignore
            End Try
            Dim str As String = WC.DownloadMyString("https://api.telegram.org/bot" & BToken.Trim & "/getMe", 10000)
            Dim Q As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(str)
            WC.Dispose()
            WC = Nothing
            If Q.Item("ok") = "true" Then
                WBG.Send(ConnectedTerminal, ZB_OK & MyCommand(1), True)
            Else
                WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB & Q.Item("description"), True)
            End If
        Catch EX As Exception
            WBG.Send(ConnectedTerminal, ZB_BAD & MyCommand(1) & ZB & EX.Message, False)
            ErrorToLog(EX)
        End Try
    End Sub

    Friend Sub Waiter_QIWI_CONNECTION_TEST(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                            ByVal WBG As Waiter_BG,
                                            ByVal MyCommand() As String)
        Try
            Dim ReturnCode As Integer = 0
            Dim ReturnString As String = ""
            Try
                Dim MyReq As HttpWebRequest = HttpWebRequest.Create("https://edge.qiwi.com/funding-sources/v1/accounts/current")
                With MyReq
                    .Accept = "application/json"
                    .ContentType = "application/json"
                    .Headers.Add("Authorization", "Bearer " & MyCommand(2).Trim)
                End With
                Dim Q1 As String = ReadRequest(MyReq, False)
            Catch EX As Exception
                ReturnCode = 1
                ReturnString = EX.Message
            End Try
            Dim ArgsStr As New StringBuilder
            AddArgsToString(ArgsStr, MyCommand(1), ReturnCode, ReturnString)
            WBG.Send(ConnectedTerminal, ZB_OK & ArgsStr.ToString.TrimEnd(ZB), False)
            ArgsStr.Length = 0
            ArgsStr = Nothing
        Catch EX As Exception
            ErrorToLog(EX)
        End Try
    End Sub

    Friend Sub Waiter_SET_SMOTRESHKA_USER_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo,
                                    ByVal WBG As Waiter_BG,
                                    ByVal MyCommand() As String)
        Try
            Dim res As String = ""
            Dim MUsr As User = FindUSRindexFromShortGUID(MyCommand(1))
            If Not IsNothing(MUsr) Then
                If MyCommand.Length < 3 Then
                    MUsr.Billing.SmotreshkaUserID = ""
                    MUsr.Billing.SmotreshkaLogin = ""
                    MUsr.Billing.SmotreshkaPass = ""
                    Exit Sub
                Else
                    If IsNothing(FindUsrIndexFromSmotreshkaID(MyCommand(2))) Then MUsr.Billing.SmotreshkaUserID = MyCommand(2)
                    MUsr.Billing.SmotreshkaLogin = MyCommand(3)
                    MUsr.Billing.SmotreshkaPass = MyCommand(4)
                    Dim ApiURL As String = "https://" & MyParams.SmotreshkaURL.ToLower.Replace(".lfstrm.tv", "").TrimEnd("/").Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/accounts"
                    Dim JSON_String As String = "{""username"" : """ & EscapeString(MUsr.Billing.SmotreshkaLogin) & """,  ""email"": """ & MUsr.PersonalInfo.Mail & """, ""password"": """ & EscapeString(MUsr.Billing.SmotreshkaPass) & """, ""info"": {""fio"": """ & EncodeJSON(MUsr.PersonalInfo.FIO2) & """}}"
                    Try
                        If MyParams.Smotreshka_Logs Then
                            WriteToLog("[Dbg] Smotreshka.TV [Out]: " & ApiURL)
                            WriteToLog("[Dbg] Smotreshka.TV [Out]: " & Replace(JSON_String, """password"": """ & EscapeString(MUsr.Billing.SmotreshkaPass) & """", """password"": ""***"""))
                        End If
                        res = POSTWebRequest(ApiURL, JSON_String)
                        If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & res)
                    Catch ex As Exception
                        Try
                            SendToActionHub("smotreshka_tv", Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & ApiURL & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & MUsr.Autorize.Login)
                            JSON_String = "{""username"" : """ & MUsr.Billing.SmotreshkaLogin & """,  ""email"": """ & MUsr.PersonalInfo.Mail & """, ""info"": {""fio"": """ & EncodeJSON(MUsr.PersonalInfo.FIO2) & """}}"
                            If MyParams.Smotreshka_Logs Then
                                WriteToLog("[Dbg] Smotreshka.TV [Out]: " & ApiURL)
                                WriteToLog("[Dbg] Smotreshka.TV [Out]: " & JSON_String)
                            End If
                            res = POSTWebRequest(ApiURL, JSON_String)
                            If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & res)
                        Catch ex2 As Exception
                            Try
                                SendToActionHub("smotreshka_tv", Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & ApiURL & NewLineConst & "Arg: " & JSON_String & NewLineConst & "Ret: " & ex2.Message & NewLineConst & "Usr: " & MUsr.Autorize.Login)
                                JSON_String = "{""username"" : """ & MUsr.Billing.SmotreshkaLogin & """}"
                                If MyParams.Smotreshka_Logs Then
                                    WriteToLog("[Dbg] Smotreshka.TV [Out]: " & ApiURL)
                                    WriteToLog("[Dbg] Smotreshka.TV [Out]: " & JSON_String)
                                End If
                                res = POSTWebRequest(ApiURL, JSON_String)
                                If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & res)
                            Catch ex3 As Exception
                                ErrorToLog(ex3, , True)
                                SendToActionHub("smotreshka_tv", Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & ApiURL & NewLineConst & "Arg: " & JSON_String & NewLineConst & "Ret: " & ex3.Message & NewLineConst & "Usr: " & MUsr.Autorize.Login)
                            End Try
                        End Try
                    End Try
                End If
            End If
            WBG.Send(ConnectedTerminal, ZB_OK & MyCommand(1) & ZB & True, True)
        Catch EX As Exception
            ErrorToLog(EX, , True)
        End Try
    End Sub

End Module
End Namespace
