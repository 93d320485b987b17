Imports EldaTor.Settings
Imports System.Net
Imports System.Net.Security
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text
Imports MikroTikObjects
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Waiter_GET_OMEGA_CNANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim Result As String = ""
        Dim APICommand As String = ""

        Try
            Dim strdtm As DateTime = Now
            Dim strdtm_string As String = DateToUNIXtime(strdtm)
            APICommand = MyParams.OmegaTV_API_URL + "/tariff/base/list"
            Dim Answer As String = POSTWebRequest(APICommand, "",
                        {"API_ID", MyParams.OmegaTV_PublicKey,
                        "API_TIME", strdtm_string,
                        "API_HASH", GenerateSHA256String(BuildOmegaTVMessage(strdtm_string, ""), MyParams.OmegaTV_PrivateKey)}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

            Dim JSONClass As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Answer)
            Dim IPAnswer As New StringBuilder
            Dim AlreadyAdded As New List(Of Integer)
            For Each ChannelJSON In JSONClass.Item("result")
                Dim ItemName As String = CStr(ChannelJSON.Item("tariff_name"))
                Dim ItemID As String = CStr(ChannelJSON.Item("tariff_id"))
                If AlreadyAdded.IndexOf(ItemID) < 0 Then
                    AlreadyAdded.Add(ItemID)
                    AddArgsToString(IPAnswer, ItemName)
                    Dim SecondPart As New StringBuilder
                    For Each SecondChannelJSON In ChannelJSON.Item("hls_channels")
                        Dim SecondItemName As String = CStr(SecondChannelJSON.Item("id"))
                        Dim SecondItemID As String = CStr(SecondChannelJSON.Item("name"))
                        Dim SecondItemStatus As String = " "
                        SecondPart.Append(SecondItemID + "||" + SecondItemStatus + "||")
                    Next
                    AddArgsToString(IPAnswer, SecondPart.ToString)
                    SecondPart.Length = 0
                    SecondPart = Nothing
                End If
            Next

            APICommand = MyParams.OmegaTV_API_URL + "/tariff/bundle/list"
            Answer = POSTWebRequest(APICommand, "",
                        {"API_ID", MyParams.OmegaTV_PublicKey,
                        "API_TIME", strdtm_string,
                        "API_HASH", GenerateSHA256String(BuildOmegaTVMessage(strdtm_string, ""), MyParams.OmegaTV_PrivateKey)}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

            JSONClass = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Answer)
            Try
                For Each ChannelJSON In JSONClass.Item("result")
                    Dim ItemName As String = CStr(ChannelJSON.Item("tariff_name"))
                    Dim ItemID As String = CStr(ChannelJSON.Item("tariff_id"))
                    If AlreadyAdded.IndexOf(ItemID) < 0 Then
                        AlreadyAdded.Add(ItemID)
                        AddArgsToString(IPAnswer, ItemName)
                        Dim SecondPart As New StringBuilder
                        For Each SecondChannelJSON In ChannelJSON.Item("hls_channels")
                            Dim SecondItemName As String = CStr(SecondChannelJSON.Item("id"))
                            Dim SecondItemID As String = CStr(SecondChannelJSON.Item("name"))
                            Dim SecondItemStatus As String = " "
                            SecondPart.Append(SecondItemID + "||" + SecondItemStatus + "||")
                        Next
                        AddArgsToString(IPAnswer, SecondPart.ToString)
                        SecondPart.Length = 0
                        SecondPart = Nothing
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try


            WBG.Send(ConnectedTerminal, "WAITER" + CommandSeparator + MyCommand(1) + CommandSeparator + IPAnswer.ToString, True, Nothing, Nothing)
            IPAnswer.Length = 0
            IPAnswer = Nothing
            Result = ""
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1) + CommandSeparator + ex.Message, True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("omegatv", "GET_OMEGA_CNANNELS", "URL: " + APICommand + NewLineConst + "Ret: " + ex.Message)
        End Try
    End Sub
    Friend Sub Waiter_GET_SMOTRESHKA_CNANNELS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim MyClient As New Net.WebClient
            Try
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls
            Catch ex As Exception

            End Try

            Dim APICommand As String = "https://" + MyCommand(2).ToLower.Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") + ".lfstrm.tv/v2/subscriptions"
            Dim Answer As String = "{""result"": " + MyClient.DownloadString(APICommand) + "}"
            Dim JSONClass As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Answer)
            Dim JSONParts = JSONClass.Item("result")
            If Answer.Length > 0 Then
                Dim Answer2 As New StringBuilder()
                Dim ID As String
                Dim Name As String
                Dim Hash As Object
                For Each JSONPart In JSONParts
                    ID = JSONPart.Item("id")
                    Name = JSONPart.Item("name")
                    If Name.Length = 0 Then Name = " "
                    Hash = JSONPart.Item("channels")
                    If Not IsNothing(ID) And Not IsNothing(Hash) Then
                        If ID.Length > 0 Then
                            AddArgsToString(Answer2, Name)
                            If Hash.Count > 0 Then
                                Dim Answer3 As New StringBuilder()
                                For Each HashPart In Hash
                                    If HashPart.ContainsKey("regions") Then
                                        For Each RegItem In HashPart.Item("regions")
                                            If RegItem = MyCommand(3) Then
                                                GoTo AddRegion
                                            End If
                                        Next
                                        Continue For
                                    End If
AddRegion:
                                    Dim RegName As String = HashPart.Item("name")
                                    Dim RegValue = " "
                                    Answer3.Append(RegName + "||" + RegValue + "||")
                                Next
                                AddArgsToString(Answer2, Answer3.ToString)
                                Answer3.Length = 0
                                Answer3 = Nothing
                            Else
                                AddArgsToString(Answer2, "|| || ||")
                            End If
                        End If
                    End If
                Next
                WBG.Send(ConnectedTerminal, "WAITER" + CommandSeparator + MyCommand(1) + CommandSeparator + Answer2.ToString, True, Nothing, Nothing)
                Answer2.Length = 0
                Answer2 = Nothing
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1), True, Nothing, Nothing)
            End If
            MyClient.Dispose()
            MyClient = Nothing
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1) + CommandSeparator + ex.Message, False, Nothing, Nothing)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Waiter_REMOVE_TARIF(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim CurrentCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(CurrentCashier) Then
                If CurrentCashier.CheckPermission(CashierPermission.ProcessTarifs) Then
                    For ir = 1 To MyCommand.Length - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 2, 1)
                        Dim CurrentTarif As TarifInfo = Nothing
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            CurrentTarif = FindIndexCore.FindTarifIndexFromGUID(CStr(MyCommand(ir)))
                        Else
                            CurrentTarif = FindIndexCore.FindTarifIndexFromGUID(CStr(MyCommand(ir + 1)))
                        End If
                        If Not IsNothing(CurrentTarif) Then
                            For i = UsersArray.Count - 1 To 0 Step -1
                                Dim CurrentUser As User = UsersArray(i)
                                If CurrentUser.Billing.Tarif.GUID = CurrentTarif.GUID Then
                                    CurrentUser.Billing.ChangeTariffInitiator = CurrentCashier.GUID
                                    CurrentUser.Billing.SetTarif("", False, False, False, False, False, False, False, False, True, False, False)
                                End If
                            Next
                            For i = RemovedUsers.Count - 1 To 0 Step -1
                                If RemovedUsers(i).Billing.Tarif.GUID = CurrentTarif.GUID Then
                                    RemovedUsers(i).Billing.ChangeTariffInitiator = CurrentCashier.GUID
                                    RemovedUsers(i).Billing.SetTarif("", False, False, False, False, False, False, False, False, True, False, False)
                                End If
                            Next
                            WriteActionLog(InitiatorAction.TariffRemove, CInt(If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.API, InitiatorType.Cashier)), CurrentCashier.GUID, CurrentTarif.GUID, 0, CurrentTarif.Name, "", "")
                            AddToSQLStack("DELETE FROM `tarifs` WHERE `tarif_guid` = " + CStr(CurrentTarif.GUID) + ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            AddToSQLStack("DELETE FROM `system_objects` WHERE `id` = " + CStr(CurrentTarif.GUID) + " and `object_type` = 0;", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            MyParams.Tarifs.Remove(CurrentTarif)
                            WBG.Send(ConnectedTerminal, "WAITER" + CommandSeparator + MyCommand(1) + CommandSeparator + CStr(True), True, Nothing, Nothing)
                        Else
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1) + CommandSeparator + "Tarif not found!", True, Nothing, Nothing)
                            End If
                        End If
                    Next
                    BG_Worker.CalculateLimits()

                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim CurrentInstance As MikroTikObjects = MyParams.MTikObjects(i)
                        If Not IsNothing(CurrentInstance.MT_Sync) Then
                            If CurrentInstance.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then
                                CurrentInstance.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                            End If
                            If CurrentInstance.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                CurrentInstance.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                            End If
                            CurrentInstance.NeedToSync = True
                        End If
                    Next
                End If
            End If
            NeedToResend_Tarifs = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Waiter_REMOVE_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim CurrentCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(CurrentCashier) Then
                If CurrentCashier.CheckPermission(CashierPermission.ProcessGroups) Then
                    For ir = 1 To MyCommand.Length - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 2, 1)
                        Dim CurrentGroup As GroupInfo = Nothing
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            CurrentGroup = FindIndexCore.FindGroupIndexFromGUID(CStr(MyCommand(ir)))
                        Else
                            CurrentGroup = FindIndexCore.FindGroupIndexFromGUID(CStr(MyCommand(ir + 1)))
                        End If
                        If Not IsNothing(CurrentGroup) Then
                            For i = UsersArray.Count - 1 To 0 Step -1
                                Dim CurrentUser As User = UsersArray(i)
                                If CurrentUser.Billing.Group.GUID = CurrentGroup.GUID Then CurrentUser.Billing.Group = NullGroup
                            Next
                            For i = RemovedUsers.Count - 1 To 0 Step -1
                                If RemovedUsers(i).Billing.Group.GUID = CurrentGroup.GUID Then RemovedUsers(i).Billing.Group = NullGroup
                            Next
                            WriteActionLog(InitiatorAction.GroupRemove, InitiatorType.Cashier, CurrentCashier.GUID, CurrentGroup.GUID, 0, CurrentGroup.Name, "", "")
                            AddToSQLStack("DELETE FROM `groups` WHERE `group_guid` = " + CStr(CurrentGroup.GUID) + ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            AddToSQLStack("DELETE FROM `system_objects` WHERE `id` = " + CStr(CurrentGroup.GUID) + " and `object_type` = 1;", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            MyParams.Groups.Remove(CurrentGroup)
                            WBG.Send(ConnectedTerminal, "WAITER" + CommandSeparator + MyCommand(1) + CommandSeparator + CStr(True), True, Nothing, Nothing)
                        Else
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1) + CommandSeparator + "Group not found!", False, Nothing, Nothing)
                            End If
                        End If
                    Next
                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim CurrentInstance As MikroTikObjects = MyParams.MTikObjects(i)
                        If Not IsNothing(CurrentInstance.MT_Sync) Then
                            If CurrentInstance.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then
                                CurrentInstance.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                            End If
                            If CurrentInstance.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                CurrentInstance.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                            End If
                            CurrentInstance.NeedToSync = True
                        End If
                    Next
                Else
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1) + CommandSeparator + String.Format(Strings(1125), CurrentCashier.CashierLogin), False, Nothing, Nothing)
                    End If
                End If
            End If
            NeedToResend_Groups = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Waiter_REPROCESS_SMS_PAYS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim MySQL As SQL = Nothing
        Try
            MySQL = New SQL("", False, False, False, True, False, False, False, True, False, 0)
            If MySQL.isConnected = False Then
                WBG.Send(ConnectedTerminal, "ALERT_BAD" + CommandSeparator + "#STRINGS_770#", False, Nothing, Nothing)
            Else
                Dim SMSReader As New SMS_BG_Read
                For i = 1 To MyCommand.Length - 1
                    Dim SmsID As Long
                    If Long.TryParse(MyCommand(i), SmsID) Then
                        Dim SMSDATA As List(Of Object()) = MySQL.ReadSQLQuery("SELECT `sms_text`, `sender` FROM `smspay_log` WHERE `id` = " + CStr(SmsID), False)
                        If SMSDATA.Count > 0 Then
                            Dim NewSmsInfo As New SMS_BG_Read.SMS_INFO(CStr(SMSDATA.Item(0)(0)), Now, -1, CStr(SMSDATA.Item(0)(1)), "", 0)
                            SMSReader.ProcessSms(NewSmsInfo, CInt(MyCommand(i)), MySQL)
                        End If
                    End If
                Next
                SMSReader = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            If Not IsNothing(MySQL) Then MySQL.ConnectionClose()
            MySQL = Nothing
        End Try
    End Sub
    Friend Sub Waiter_REPROCESS_EMAIL_PAYS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim MySQL As SQL = Nothing
        Try
            MySQL = New SQL("", False, False, False, True, False, False, False, True, False, 0)
            If MySQL.isConnected = False Then
                WBG.Send(ConnectedTerminal, "ALERT_BAD" + CommandSeparator + "#STRINGS_770#", False, Nothing, Nothing)
            Else
                Dim MailReader As New Mail_BG
                For i = 1 To MyCommand.Length - 1
                    If Not IsNothing(MyCommand(i)) Then
                        If IsNumeric(MyCommand(i)) Then
                            Dim MAILDATA As List(Of Object()) = MySQL.ReadSQLQuery("SELECT `email_text` FROM `emailpay_log` WHERE `id` = " + MyCommand(i), False)
                            If MAILDATA.Count > 0 Then MailReader.ProcessMail(CStr(MAILDATA.Item(0)(0)), CInt(MyCommand(i)))
                        End If
                    End If
                Next
                MailReader = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        Finally
            If Not IsNothing(MySQL) Then MySQL.ConnectionClose()
            MySQL = Nothing
        End Try
    End Sub

    Friend Sub Waiter_CHECK_EMAIL_READ(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim WorkParamResult As String = ""
        Dim Pop3Client As OpenPop.Pop3.Pop3Client = Nothing
        Try
            Pop3Client = New OpenPop.Pop3.Pop3Client

            Dim login = MyCommand(2)
            Dim pass = MyCommand(3)
            Dim port As Integer = CInt(MyCommand(4))
            Dim hostname = MyCommand(5)
            Dim useSsl As Boolean = CBool(MyCommand(6))

            Pop3Client.Connect(hostname, port, useSsl)
            Pop3Client.Authenticate(login, pass)

            If Pop3Client.Connected = True Then
                If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.WEB_Admin Then
                    WBG.Send(ConnectedTerminal, "WAITER" + CommandSeparator + MyCommand(1), True, Nothing, Nothing)
                Else
                    WorkParamResult = "ALERT:%STRINGS_1111%"
                End If
            Else
                If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.WEB_Admin Then
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1) + CommandSeparator, True, Nothing, Nothing)
                Else
                    WorkParamResult = "ALERT_BAD:Can`t connect!"
                End If
            End If
        Catch ex As Exception
            If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.WEB_Admin Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" + CommandSeparator + MyCommand(1) + CommandSeparator + ex.Message, True, Nothing, Nothing)
            Else
                WorkParamResult = "ALERT_BAD:" + ex.Message
            End If
        Finally
            If Not IsNothing(Pop3Client) Then Pop3Client.Dispose()
        End Try
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.WEB_Admin Then
                Dim MySQL As New SQL("", False, False, False, True, False, False, False, True, False, 0)
                If MySQL.isConnected Then MySQL.ExecuteSQL("INSERT INTO `workparams` VALUES ('WAITER_" + EscapeString(MyCommand(7)) + "','" + EscapeString(WorkParamResult) + "')", False)
                MySQL.ConnectionClose()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
End Module
End Namespace
