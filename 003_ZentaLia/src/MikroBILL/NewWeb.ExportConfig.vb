' Serializes groups of settings from MyParams into JSON documents and stores each one as a row of
' the `system_objects` table. Each Config_* builder fills a MyJSONwriter, reads the text back with
' RedadToEnd, escapes it for a single-quoted SQL literal and appends one upsert statement to the
' caller's list. Export_Config drives this. After a connection check and a one-minute guard on
' LastReadCFG, it walks the NeedToSync_Config_* flags in a fixed order, clears each raised flag,
' calls the matching builder and executes the statement that builder produced. The builders and
' the driver catch their own exceptions and hand them to ErrorToLog.
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Friend Class NewWeb

    ''' <summary>
    ''' Builds the conf_system row (id 777777710600, object_type 106). SQL_A.Add is the last step,
    ''' so any exception while building leaves the list unchanged and the error is only logged.
    ''' </summary>
    Public Sub Config_System(ByRef SQL_A As List(Of String))
        Try
            Dim jsonWriter As New MyJSONwriter()
            Dim r As String
            'System
            With MyParams
                ' The id written into the JSON repeats the row id used in the INSERT below. Change
                ' both together so the stored document and its row key stay in agreement.
                jsonWriter.AddParam("id", 777777710600)
                jsonWriter.AddParam("MikroREMOTE_Port", .MikroREMOTE_Port)
                jsonWriter.AddParam("UsePHPapi", .UsePHPapi)
                jsonWriter.AddParam("PHP_API_Port", .PHP_API_Port)
            End With
            ' Closes the top-level object. Every parameter has to be added before this call, and
            ' the text is read back only after it.
            jsonWriter.EndObject(1)
            r = jsonWriter.RedadToEnd()
            ' Backslashes are doubled before quotes are escaped. For JSON text a'b\c this gives
            ' a\'b\\c. In the reverse order the added backslash would itself be doubled into \\',
            ' which ends the SQL string early.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710600, 'conf_system',106,'" & r.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the conf_ya_map row (id 777777710300, object_type 103) from the map key and centre
    ''' coordinates, following the same build, read, escape and append steps as Config_System.
    ''' </summary>
    Public Sub Config_YaMap(ByRef SQL_A As List(Of String))
        Try
            Dim jsonWriter As New MyJSONwriter()
            Dim r As String
            'Config
            With MyParams
                jsonWriter.AddParam("id", 777777710300)
                jsonWriter.AddParam("YandexMapKey", .YandexMapKey, True)
                jsonWriter.AddParam("MapCenterCoords", .MapCenterCoords, True)
            End With
            jsonWriter.EndObject(1)
            r = jsonWriter.RedadToEnd()
            ' On an existing id, ON DUPLICATE KEY UPDATE replaces object_name and object_data and
            ' resets quick_info to empty. object_type keeps its stored value because it is not
            ' listed in the update.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710300, 'conf_ya_map',103,'" & r.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the conf_enter row (id 777777710200, object_type 102) from the logon and
    ''' web-authorization settings.
    ''' </summary>
    Public Sub Config_Enter(ByRef SQL_A As List(Of String))
        Try
            Dim jsonWriter As New MyJSONwriter()
            Dim r As String

            With MyParams
                jsonWriter.AddParam("id", 777777710200)
                jsonWriter.AddParam("SingleIPLogon", .SingleIPLogon)
                jsonWriter.AddParam("AutoLogonIfIPMatch", .AutoLogonIfIPMatch)
                jsonWriter.AddParam("JavaIP", .JavaIP)
                jsonWriter.AddParam("NoCaseSensitiveLogin", .NoCaseSensitiveLogin)
                jsonWriter.AddParam("UseWEBAuth", .UseWEBAuth)
                jsonWriter.AddParam("WebAuthorityTimeout", .WebAuthorityTimeout)
                jsonWriter.AddParam("AutoWEBAuth", .AutoWEBAuth)
                jsonWriter.AddParam("WEBAuthAutoAdd", .WEBAuthAutoAdd)
                ' The JSON key differs from the property it reads (WEB_AuthAddOnlyGrayIP). Readers
                ' of object_data see only the key, so renaming the property does not change the
                ' stored name.
                jsonWriter.AddParam("WEBAuthAddOnlyGrayIP", .WEB_AuthAddOnlyGrayIP)
                jsonWriter.AddParam("WEBAuthAutoAddMaxNums", .WEBAuthAutoAddMaxNums)
                jsonWriter.AddParam("WhenLogonGotoHotspot", .WhenLogonGotoHotspot)
                jsonWriter.AddParam("ShowContractOnFirstLogon", .ShowContractOnFirstLogon)
                jsonWriter.AddParam("FirstLogonPage", .FirstLogonPage, True)
                jsonWriter.AddParam("UseMaskedLogin", .UseMaskedLogin)
                jsonWriter.AddParam("LoginPlaceholder", .LoginPlaceholder, True)
                jsonWriter.AddParam("LoginPattern", .LoginPattern, True)
                jsonWriter.AddParam("LoginInputSlot", .LoginInputSlot, True)
            End With
            jsonWriter.EndObject(1)
            r = jsonWriter.RedadToEnd()
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710200, 'conf_enter',102,'" & r.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs at most once per call and writes only the sections whose NeedToSync flag is raised.
    ''' Each section gets its own fresh list, so a statement left over from one builder can never be
    ''' executed for another.
    ''' </summary>
    Friend Sub Export_Config(ByVal SQLobj As SQL)
        Try
            ' Returning here leaves every flag untouched, so pending sections are exported on a
            ' later call once a connection exists.
            If Not SQLobj.isConnected Then Exit Sub
            ' Skips the whole export while LastReadCFG is less than a minute old. A call 40
            ' seconds after it gives 0.67 minutes and returns; a call 65 seconds after it
            ' proceeds. Raised flags stay set meanwhile.
            If (Now - LastReadCFG).TotalMinutes < 1 Then Exit Sub

            ' Cleared once before any section runs, so SQL_Status reflects only the statements
            ' executed in this call.
            SQLobj.SQL_Status = ""

            If MyParams.NeedToSync_Config_Abon_And_Logs Then
                ' The flag is lowered before the builder runs. Each raised flag therefore produces
                ' one attempt, whether or not building or executing the statement succeeds.
                MyParams.NeedToSync_Config_Abon_And_Logs = False
                Dim SQL_A As New List(Of String)
                NW.Config_AbonAndLogs(SQL_A)
                ' Only the last entry is executed, and Config_AbonAndLogs, Config_Enter,
                ' Config_YaMap and Config_System each append exactly one statement. A builder that
                ' failed and caught its exception leaves the list empty, so Count is 0 and nothing
                ' runs.
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_Enter Then
                MyParams.NeedToSync_Config_Enter = False
                Dim SQL_A As New List(Of String)
                NW.Config_Enter(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_YaMap Then
                MyParams.NeedToSync_Config_YaMap = False
                Dim SQL_A As New List(Of String)
                NW.Config_YaMap(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            ' The same pattern repeats for every section below: clear the flag, build into a new
            ' list, execute its last statement, then drop the list.
            If MyParams.NeedToSync_Config_Plugin Then
                MyParams.NeedToSync_Config_Plugin = False
                Dim SQL_A As New List(Of String)
                NW.Config_Plugin(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_PayPlugin Then
                MyParams.NeedToSync_Config_PayPlugin = False
                Dim SQL_A As New List(Of String)
                NW.Config_PayPlugin(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_Finance Then
                MyParams.NeedToSync_Config_Finance = False
                Dim SQL_A As New List(Of String)
                NW.Config_Finance(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_System Then
                MyParams.NeedToSync_Config_System = False
                Dim SQL_A As New List(Of String)
                ' Config_System above supplies the single upsert for the conf_system row.
                NW.Config_System(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_Online_Payments Then
                MyParams.NeedToSync_Config_Online_Payments = False
                Dim SQL_A As New List(Of String)
                NW.Config_Online_Payments(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If


            If MyParams.NeedToSync_Config_DbPref Then
                MyParams.NeedToSync_Config_DbPref = False
                Dim SQL_A As New List(Of String)
                NW.Config_DbPref(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_UsersAdd Then
                MyParams.NeedToSync_Config_UsersAdd = False
                Dim SQL_A As New List(Of String)
                NW.Config_UsersAdd(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            If MyParams.NeedToSync_Config_WEBcaps Then
                MyParams.NeedToSync_Config_WEBcaps = False
                Dim SQL_A As New List(Of String)
                NW.Config_WEBcaps(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

            ' This is the last section. The order here only fixes which statements run first in
            ' one call, because each section writes its own row.
            If MyParams.NeedToSync_Config_LogsBackupsUpdates Then
                MyParams.NeedToSync_Config_LogsBackupsUpdates = False
                Dim SQL_A As New List(Of String)
                NW.Config_LogsBackupsUpdates(SQL_A)
                If SQL_A.Count > 0 Then SQLobj.ExecuteSQL(SQL_A(SQL_A.Count - 1), False)
                SQL_A.Clear()
                SQL_A = Nothing
            End If

        Catch ex As Exception
            ' An exception in one section skips all later sections. Their flags are still set
            ' because they are lowered only when reached, so those sections run on a later call.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the largest document, conf_abon_and_logs (id 777777710000, object_type 100). For
    ''' several features it writes a top-level switch followed by a nested *OBJ object holding that
    ''' feature's settings.
    ''' </summary>
    Public Sub Config_AbonAndLogs(ByRef SQL_A As List(Of String))
        Try
            Dim jsonWriter As New MyJSONwriter()
            Dim r As String
            'Config
            With MyParams
                'Config Abonents and Logs
                jsonWriter.AddParam("id", 777777710000)
                jsonWriter.AddParam("UserCanChangePassword", .UserCanChangePassword)
                jsonWriter.AddParam("ClientCanChangeMAC", .ClientCanChangeMAC)
                jsonWriter.AddParam("UserCanChangeTarif", .UserCanChangeTarif)
                jsonWriter.AddParam("EnablePayCards", .EnablePayCards)
                jsonWriter.AddParam("UseTicketsForUsers", .UseTicketsForUsers)
                jsonWriter.AddParam("EnableUseServices", .EnableUseServices)
                jsonWriter.AddParam("HideServicesList", .HideServicesList)
                jsonWriter.AddParam("CanSendMoney", .CanSendMoney)
                ' Every StartObject here is matched by an EndObject(1) before the next top-level
                ' key. An unbalanced pair would place all following keys inside the nested object.
                jsonWriter.StartObject("CanSendMoneyOBJ")
                ' Key SendMoneyCost is filled from SendMoneyPrice; the stored key, not the
                ' property name, is what readers of the JSON depend on.
                jsonWriter.AddParam("SendMoneyCost", .SendMoneyPrice)
                jsonWriter.AddParam("SendMoneyCommission", .SendMoneyCommission)
                jsonWriter.EndObject(1)
                jsonWriter.AddParam("CanSendMoney2", .CanSendMoney2)
                jsonWriter.StartObject("CanSendMoney2OBJ")
                jsonWriter.AddParam("QiwiLogin", .QiwiLogin, True)
                jsonWriter.AddParam("QiwiToken", .QiwiToken, True)
                jsonWriter.AddParam("SendMoneyCost2", .SendMoneyPrice2)
                jsonWriter.AddParam("SendMoneyCommission2", .SendMoneyCommission2)
                jsonWriter.EndObject(1)
                jsonWriter.AddParam("UseCardEnter", .UseCardEnter)
                jsonWriter.StartObject("UseCardEnterOBJ")
                jsonWriter.AddParam("CardClientsIP", .CardClientsIP)
                jsonWriter.AddParam("TarifForUsersCreatedWithCard", .TarifForUsersCreatedWithCard)
                jsonWriter.AddParam("GroupForUsersCreatedWithCard", .GroupForUsersCreatedWithCard)
                jsonWriter.AddParam("CardClientsPPP", .CardClientsPPP, True)
                jsonWriter.AddParam("GetClientsMAC", .GetClientsMAC)
                jsonWriter.AddParam("CardRegistrOnlyDirectLink", .Card_RegistrOnlyDirectLink)
                jsonWriter.AddParam("CardRegistrFullData", .Card_RegistrFullData)
                jsonWriter.AddParam("CardRegistrShowOferta", .Card_RegistrShowOferta)
                jsonWriter.EndObject(1)
                jsonWriter.AddParam("SMS_Registr", .SMS_Registr)
                jsonWriter.StartObject("SMS_RegistrOBJ")
                jsonWriter.AddParam("SmsRegistrClientsIP", .SmsRegistrClientsIP)
                jsonWriter.AddParam("SMS_Registr_Tarif", .SMS_Registr_Tarif)
                jsonWriter.AddParam("SMS_Registr_Group", .SMS_Registr_Group)
                jsonWriter.AddParam("SMS_Registr_PPP", .SMS_Registr_PPP, True)
                ' Each array element becomes its own numbered key. A three-element
                ' CreateClientSMSText yields CreateClientSMSText_0, _1 and _2, and an empty array
                ' adds no keys.
                For i As Integer = 0 To .SMSInformer.CreateClientSMSText.Length - 1
                    jsonWriter.AddParam("CreateClientSMSText_" & i, .SMSInformer.CreateClientSMSText(i), True)
                Next
                jsonWriter.AddParam("SMS_Registr_LoginEqTel", .SMS_Registr_LoginEqTel)
                jsonWriter.AddParam("GetClientsMAC2", .GetClientsMAC2)
                jsonWriter.AddParam("SMS_RegistrOnlyDirectLink", .SMS_RegistrOnlyDirectLink)
                jsonWriter.AddParam("SMS_RegistrFullData", .SMS_RegistrFullData)
                jsonWriter.AddParam("SMS_RegistrShowOferta", .SMS_RegistrShowOferta)
                jsonWriter.EndObject(1)
                jsonWriter.AddParam("Email_Registr", .Email_Registr)
                jsonWriter.StartObject("Email_RegistrOBJ")
                jsonWriter.AddParam("EmailRegistrClientsIP", .EmailRegistrClientsIP)
                jsonWriter.AddParam("Email_Registr_Tarif", .Email_Registr_Tarif)
                jsonWriter.AddParam("Email_Registr_Group", .Email_Registr_Group)
                jsonWriter.AddParam("Email_Registr_PPP", .Email_Registr_PPP, True)
                For i As Integer = 0 To .SMSInformer.CreateClientEmailText3.Length - 1
                    ' Same numbered-key expansion for the e-mail texts. These calls pass no third
                    ' argument, unlike the SMS texts above.
                    jsonWriter.AddParam("CreateClientEmailText3_" & i, .SMSInformer.CreateClientEmailText3(i))
                Next
                jsonWriter.AddParam("Email_Registr_LoginEqMail", .Email_Registr_LoginEqMail)
                jsonWriter.AddParam("GetClientsMAC3", .GetClientsMAC3)
                jsonWriter.AddParam("Email_RegistrOnlyDirectLink", .Email_RegistrOnlyDirectLink)
                jsonWriter.AddParam("Email_RegistrFullData", .Email_RegistrFullData)
                jsonWriter.AddParam("Email_RegistrShowOferta", .Email_RegistrShowOferta)
                jsonWriter.EndObject(1)
                jsonWriter.AddParam("UseSpeedTest", .UseSpeedTest)
                jsonWriter.StartObject("SpeedTestOBJ")
                ' The speed-test entries form an array of anonymous objects, each opened with a
                ' nameless StartObject and closed before the next. An empty SpeedTest collection
                ' produces an empty array.
                jsonWriter.StartArray("SpeedTestItem")
                For Each Item In .SpeedTest
                    jsonWriter.StartObject()
                    jsonWriter.AddParam("Name", Item.Name, True)
                    jsonWriter.AddParam("URL", Item.URL, True)
                    ' SpeedTestSize is converted with CInt before writing, so a non-integer value
                    ' is rounded by VB conversion rules, and one outside Integer range throws and
                    ' aborts this whole builder.
                    jsonWriter.AddParam("SpeedTestSize", CInt(Item.SpeedTestSize))
                    ' The entry id is the GUID in its ToString text form.
                    jsonWriter.AddParam("id", Item.GUID.ToString, True)
                    jsonWriter.EndObject(1)
                Next
                jsonWriter.EndArray()
                jsonWriter.EndObject(1)
                jsonWriter.AddParam("UseExtermalSpeedTest", .UseExtermalSpeedTest)
                jsonWriter.AddParam("WEB_Pass_Restore", .WEB_Pass_Restore)
                ' RestorePassSMSText expands into numbered keys in the same way as the
                ' registration texts.
                For i As Integer = 0 To .SMSInformer.RestorePassSMSText.Length - 1
                    jsonWriter.AddParam("RestorePassSMSText_" & i, .SMSInformer.RestorePassSMSText(i), True)
                Next
                jsonWriter.AddParam("WEB_Pass_Restore_Email", .WEB_Pass_Restore_Email)
                For i As Integer = 0 To .SMSInformer.RestorePassEmailText3.Length - 1
                    jsonWriter.AddParam("RestorePassEmailText3_" & i, .SMSInformer.RestorePassEmailText3(i))
                Next
                jsonWriter.AddParam("SMS_RestoreWithoutLogin", .SMS_RestoreWithoutLogin)
                jsonWriter.AddParam("SaveSpeeds", .SaveSpeeds)
                jsonWriter.AddParam("SaveSpeedsInterval", .SaveSpeedsInterval)
                jsonWriter.AddParam("SaveChangeOnOfflineStatus", .SaveChangeOnOfflineStatus)
                jsonWriter.AddParam("SaveChangeOnOfflineStatusInterval", .SaveChangeOnOfflineStatusInterval)
                jsonWriter.AddParam("SavePPP_IPs", .SavePPP_IPs)
                jsonWriter.AddParam("SavePPP_IPsInterval", .SavePPP_IPsInterval)
                jsonWriter.AddParam("SaveTrafOfDay", .SaveTrafOfDay)
                jsonWriter.AddParam("SaveTrafOfDayInterval", .SaveTrafOfDayInterval)
                jsonWriter.AddParam("ActionsLog", .ActionsLog)
                jsonWriter.AddParam("ActionsLogInterval", .ActionsLogInterval)
                jsonWriter.AddParam("UseCallerIDlogin", .UseCallerIDlogin)
                jsonWriter.AddParam("UseCallerIDloginInterval", .UseCallerIDloginInterval)
                jsonWriter.AddParam("BookmarkMessage", .BookmarkMessage)
                jsonWriter.AddParam("AllowAutoCredit", .AllowAutoCredit)
                jsonWriter.AddParam("UserCanStartAt1st", .UserCanStartAt1st)
                ' Key TicketToEmail is read from the TicketsToEmail property.
                jsonWriter.AddParam("TicketToEmail", .TicketsToEmail)
                jsonWriter.AddParam("EmailsToTickets", .EmailsToTickets, True)
                jsonWriter.AddParam("ClientCanReadTickets", .ClientCanReadTickets)
                jsonWriter.AddParam("ArchiveWEBLogin", .ArchiveWEBLogin)
                jsonWriter.AddParam("NoAccessWithoutPassport", .NoAccessWithoutPassport)
                jsonWriter.AddParam("NoInternetWithoutOferta", .NoInternetWithoutOferta)
                jsonWriter.StartArray("NoInternetWithoutOfertaOBJ")
                For Each o In .NoInternetWithoutOfertaObjects
                    ' Array items have no names, so values go straight to the underlying writer
                    ' instead of through AddParam. Each object is stored as its ToString text.
                    jsonWriter.writer.WriteValue(o.ToString)
                Next
                jsonWriter.EndArray()

                ' The language setting is stored under the key SVC_Language.
                jsonWriter.AddParam("SVC_Language", .Language, True)
            End With
            ' Closes the top-level object only after the nested objects and both arrays have been
            ' closed above.
            jsonWriter.EndObject(1)
            r = jsonWriter.RedadToEnd()
            ' Same escaping and upsert form as the other builders. Only object_data changes
            ' meaningfully on update, because object_name is constant for this id.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710000, 'conf_abon_and_logs',100,'" & r.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class
End Namespace
