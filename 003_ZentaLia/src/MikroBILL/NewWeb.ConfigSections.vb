' Turns groups of program settings into JSON documents and queues one MySQL upsert per group in
' the caller's statement list. Every method follows the same sequence: create a MyJSONwriter,
' write the group's id, write scalar settings and any nested item arrays, close the top-level
' object, read the text with RedadToEnd, escape it, and append an INSERT ... ON DUPLICATE KEY
' UPDATE for system_objects. Values come from the shared MyParams object, and plugin data comes
' from PluginsList and GetPayPlugins. None of the methods run SQL, and none depends on another
' having run first. Any exception is logged and swallowed, so a failing group adds no statement.
Imports MySqlConnector
Imports MikroBILL.BitConvertor
Imports Newtonsoft.Json
Imports System.Data.Common

Namespace ZentaLia
Partial Class NewWeb
    ''' <summary>
    ''' Builds the finance group (currency, VAT, fees, recommended sums, pay bonuses and
    ''' timely-payment discounts) and appends its upsert for row id 777777710500 with object_type
    ''' 105. SQL_A is only appended to, never read or cleared.
    ''' </summary>
    Public Sub Config_Finance(ByRef SQL_A As List(Of String))
        Try
            Dim JSONw As New MyJSONwriter
            Dim tmp_string As String
            ' Takes the shared settings object once, and all scalar values below are read through
            ' this local.
            Dim params As Settings = MyParams
            JSONw.AddParam("id", 777777710500) 'грузим всегда первым - чтобы остальные переменные могли использовать
            JSONw.AddParam("CurrencyName", params.CurrencyName, True)
            JSONw.AddParam("GlobalVAT", params.GlobalVAT)
            JSONw.AddParam("FeeTime", params.FeeTime, True)
            JSONw.AddParam("BlockMoneySize", params.BlockMoneySize)
            JSONw.AddParam("DaysBeforePay", params.DaysBeforePay)
            JSONw.AddParam("RecMarkup", params.RecMarkup)
            JSONw.AddParam("TrafficMoneySaveInterval", params.TrafficMoneySaveInterval)
            JSONw.AddParam("MonthDiscountType", params.MonthDiscountType)
            JSONw.AddParam("RocomendedSummWithCredit", params.RocomendedSummWithCredit)
            JSONw.AddParam("RocomendedSummOnInteger", params.RocomendedSummOnInteger)
            JSONw.AddParam("RocomendedSummGretherTariff", params.RocomendedSummGretherTariff)
            JSONw.AddParam("PrintPaymentMonth", params.PrintPaymentMonth)
            JSONw.AddParam("UsePayBonus", params.UsePayBonus)
            ' The bonus list is nested as a PayBonusOBJ object holding a PayBonusItem array,
            ' giving {"PayBonusOBJ":{"PayBonusItem":[{...}]}}. Each Start call must be closed by
            ' its matching End call in reverse order further down.
            JSONw.StartObject("PayBonusOBJ")
            JSONw.StartArray("PayBonusItem")
            ' An empty PayBonuses still writes the wrapper object with an empty array, so both
            ' keys are always present in the output.
            For Each a As Settings.BonusInfo In params.PayBonuses
                JSONw.StartObject()
                ' The GUID is written as text, not as a number.
                JSONw.AddParam("id", a.GUID.ToString, True)
                JSONw.AddParam("PaySize", a.PaySize)
                JSONw.AddParam("BonusSize", a.BonusSize)
                JSONw.AddParam("BonusSizeType", a.BonusSizeType)
                JSONw.AddParam("BonusType", a.BonusType)
                JSONw.StartArray("BonusLinkedTo")
                ' Linked ids are Long values but are written as JSON strings, so 42 becomes "42".
                ' AutoAddServices and AccidentLinkedGUIDs further down are written as numbers
                ' instead.
                For Each a1 As Long In a.LinkedGUIDs
                    JSONw.writer.WriteValue(a1.ToString)
                Next
                JSONw.EndArray()
                JSONw.EndObject(1)
            Next
            ' Closes PayBonusItem first and then PayBonusOBJ. Swapping these two calls would break
            ' the nesting.
            JSONw.EndArray()
            JSONw.EndObject(1)
            JSONw.AddParam("ManyBonuses", params.ManyBonuses)
            ' The JSON key is UseDiscount even though the value comes from
            ' UseTimelyPaymentDiscount. Readers must look up the JSON key.
            JSONw.AddParam("UseDiscount", params.UseTimelyPaymentDiscount)
            JSONw.StartObject("PayDiscountOBJ")
            JSONw.StartArray("PayDiscountItem")
            ' Discounts use the same wrapper-plus-array shape as bonuses, under PayDiscountOBJ and
            ' PayDiscountItem, with linked ids again written as strings.
            For Each a As Settings.TimelyPaymentDiscountInfo In params.TimelyPaymentDiscounts
                JSONw.StartObject()
                JSONw.AddParam("id", a.GUID.ToString, True)
                JSONw.AddParam("DiscountStepSize", a.DiscountStepSize)
                JSONw.AddParam("DiscountMaxSize", a.DiscountMaxSize)
                JSONw.AddParam("DiscountType", a.DiscountType)
                JSONw.AddParam("UseDayDiscount", a.UseDayDiscount)
                JSONw.AddParam("SaveDiscountAtTariffChange", a.SaveDiscountAtTariffChange)
                JSONw.StartArray("DiscountLinkedTo")
                For Each a1 As Long In a.LinkedGUIDs
                    JSONw.writer.WriteValue(a1.ToString)
                Next
                JSONw.EndArray()
                JSONw.EndObject(1)
            Next
            JSONw.EndArray()
            JSONw.EndObject(1)
            JSONw.AddParam("AllowAccessOnWeekend", params.AllowAccessOnWeekend)
            params = Nothing 'очищаем память
            ' Closes the top-level object. Reading the text only after this call yields a complete
            ' document.
            JSONw.EndObject(1)
            tmp_string = JSONw.RedadToEnd

            ' Backslashes are doubled before each single quote gets a backslash, so a'b\c becomes
            ' a\'b\\c. Doing the quote step first would double the backslash it had just added. On
            ' a duplicate id the row keeps its object_type, takes the new name and data, and
            ' quick_info is reset to empty.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710500, 'conf_finance',105,'" & tmp_string.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ' The error is logged and not rethrown. Because the Add is the last step, a failure
            ' anywhere leaves SQL_A without a finance statement, and the caller is not told.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one PluginItem entry per element of PluginsList (id, name, comment, icon, enabled
    ''' flag) and queues it as row 777777710400 with type 104.
    ''' </summary>
    Public Sub Config_Plugin(ByRef SQL_A As List(Of String))
        Try
            Dim JSONw As New MyJSONwriter
            Dim tmp_string As String
            Dim params As Settings = MyParams
            JSONw.AddParam("id", 777777710400)
            JSONw.StartArray("PluginItem")
            ' For 0 To Count - 1 runs zero times on an empty list, which gives an empty PluginItem
            ' array.
            For b = 0 To PluginsList.Count - 1
                With PluginsList(b)
                    JSONw.StartObject()
                    JSONw.AddParam("id", .ID)
                    JSONw.AddParam("Name", .Name, True)
                    JSONw.AddParam("Comment", .Comment, True)
                    JSONw.AddParam("PluginIcon", .PluginIcon)
                    JSONw.AddParam("Enabled", .Enabled)
                    JSONw.EndObject(1)
                End With
            Next
            JSONw.EndArray()
            params = Nothing
            JSONw.EndObject(1)
            tmp_string = JSONw.RedadToEnd

            ' Uses the same escaping and upsert pattern as the finance group, with its own id,
            ' name and type.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710400, 'conf_plugins',104,'" & tmp_string.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the pay plugins returned by GetPayPlugins(False, True) as id and name pairs, and
    ''' queues row 777777710800 with type 108.
    ''' </summary>
    Public Sub Config_PayPlugin(ByRef SQL_A As List(Of String))
        Try
            Dim JSONw As New MyJSONwriter
            Dim tmp_string As String
            Dim params As Settings = MyParams
            JSONw.AddParam("id", 777777710800)
            JSONw.StartArray("PayPluginsItems")
            For Each a In GetPayPlugins(False, True)
                JSONw.StartObject()
                ' PluginID is converted with CInt, so an id outside the Int32 range throws
                ' OverflowException. The Catch below logs it, and no statement is queued.
                JSONw.AddParam("id", CInt(a.PluginID))
                JSONw.AddParam("Name", a.Name, True)
                JSONw.EndObject(1)
            Next
            JSONw.EndArray()
            params = Nothing
            JSONw.EndObject(1)
            tmp_string = JSONw.RedadToEnd

            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710800, 'conf_pay_plugins',108,'" & tmp_string.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects database, web and FTP, integrity, NetFlow database and flow-statistics settings,
    ''' plus the NetActivityMasters accounts, and queues row 777777710900 with type 109.
    ''' </summary>
    Public Sub Config_DbPref(ByRef SQL_A As List(Of String))
        Try
            Dim JSONw As New MyJSONwriter
            Dim tmp_string As String
            Dim params As Settings = MyParams
            JSONw.AddParam("id", 777777710900) 'грузим всегда первым - чтобы остальные переменные могли использовать
            JSONw.AddParam("MySQLSrv", params.MySQLSrv, True)
            JSONw.AddParam("MySQL_Port", params.MySQL_Port)
            JSONw.AddParam("MySQL_Login", params.MySQL_Login, True)
            JSONw.AddParam("MySQL_Pass", params.MySQL_Pass, True)
            JSONw.AddParam("MySQL_DB_Name", params.MySQL_DB_Name, True)
            JSONw.AddParam("WEB_FTP", params.WEB_FTP)
            ' The key WEBPath is filled from WEBFolder, so the JSON name differs from the
            ' setting's name.
            JSONw.AddParam("WEBPath", params.WEBFolder, True)
            JSONw.AddParam("DBsyncTime", params.DBsyncTime)

            JSONw.AddParam("WEB_FTP_Login", params.WEB_FTP_Login, True)
            JSONw.AddParam("WEB_FTP_Pass", params.WEB_FTP_Pass, True)
            JSONw.AddParam("AutoUpdateWEB", params.AutoUpdateWEB)
            JSONw.AddParam("FullHTTPlogs", params.FullHTTPlogs)

            JSONw.AddParam("WEB_FTP_PassiveMode", params.WEB_FTP_PassiveMode)
            ' ConfigPathType is stored as its integer value through CInt.
            JSONw.AddParam("ConfigPathType", CInt(params.ConfigPathType))
            JSONw.AddParam("SFTP_Path", params.SFTP_Path, True)

            JSONw.AddParam("UseMySQLpooling", params.UseMySQLpooling)

            JSONw.AddParam("IntegrityStopApache", params.IntegrityStopApache)
            JSONw.AddParam("EvristicAnaliz", params.EvristicAnaliz)
            JSONw.AddParam("IntegrityCheck", params.IntegrityCheck)

            JSONw.AddParam("WEBDebug", params.WEBDebug)
            JSONw.AddParam("AdditionalWEBconfig", params.AdditionalWEBconfig, True)

            JSONw.AddParam("MySQLSrv_NetFlow", params.MySQLSrv_NetFlow, True)
            JSONw.AddParam("MySQL_Port_NetFlow", params.MySQL_Port_NetFlow)
            JSONw.AddParam("MySQL_Login_NetFlow", params.MySQL_Login_NetFlow, True)
            JSONw.AddParam("MySQL_Pass_NetFlow", params.MySQL_Pass_NetFlow, True)
            JSONw.AddParam("MySQL_DB_Name_NetFlow", params.MySQL_DB_Name_NetFlow, True)
            JSONw.AddParam("UseOhterMySQL_NetFlow", params.UseOhterMySQL_NetFlow)
            JSONw.AddParam("FlowCollectorTime", params.FlowCollectorTime)

            JSONw.AddParam("CleanStatTime", params.CleanStatTime)
            JSONw.AddParam("AutoResolveHostsInFlow", params.AutoResolveHostsInFlow)
            JSONw.StartArray("NetActivityMastersItems")
            ' This loop reads MyParams directly rather than the local params, and runs before
            ' params is set to Nothing.
            For Each a In MyParams.NetActivityMasters
                JSONw.StartObject()
                ' The GUID is passed as it is here, unlike the bonus and discount GUIDs, which are
                ' converted with ToString.
                JSONw.AddParam("id", a.GUID)
                JSONw.AddParam("Login", a.Login, True)
                JSONw.AddParam("Password", a.Password, True)
                JSONw.AddParam("Name", a.Name, True)
                JSONw.AddParam("SecondName", a.SecondName, True)
                JSONw.AddParam("ThirdName", a.ThirdName, True)
                JSONw.AddParam("Tel", a.Tel, True)
                JSONw.AddParam("Email", a.Email, True)
                JSONw.AddParam("Comment", a.Comment, True)
                JSONw.EndObject(1)
            Next
            JSONw.EndArray()
            params = Nothing 'очищаем память
            JSONw.EndObject(1)
            tmp_string = JSONw.RedadToEnd

            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777710900, 'conf_dbpref',109,'" & tmp_string.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects login and password generation and contract-number settings, the RequiredFields list
    ''' and the AutoAddServices ids, and queues row 777777711000 with type 110.
    ''' </summary>
    Public Sub Config_UsersAdd(ByRef SQL_A As List(Of String))
        Try
            Dim JSONw As New MyJSONwriter
            Dim tmp_string As String
            Dim params As Settings = MyParams
            JSONw.AddParam("id", 777777711000)
            ' These two values come from the nested BillParams object, not from the top level of
            ' the settings.
            JSONw.AddParam("GenCrendals", params.BillParams.GenCrendals)
            JSONw.AddParam("GenCrendalsIP", params.BillParams.GenCrendalsIP)
            ' CharsToLogin is passed through MyJoin with an empty separator argument and stored as
            ' a single text value.
            JSONw.AddParam("CharsToLogin", MyJoin(params.CharsToLogin, ""), True)
            JSONw.AddParam("LoginLenght", params.LoginLenght)
            JSONw.AddParam("PassLenght", params.PassLenght)
            JSONw.AddParam("GenLoginType", params.GenLoginType)
            JSONw.AddParam("ClientContractLen", params.ClientContractLen)
            JSONw.AddParam("ContractStart", params.ContractStart)
            JSONw.StartArray("RequiredFields")
            ' Each entry is written as a bare array value, with no key and no wrapping object.
            For Each a In MyParams.RequiredFields
                JSONw.writer.WriteValue(a)
            Next
            JSONw.EndArray()
            JSONw.StartArray("AutoAddServices")
            ' Service ids are written as JSON numbers, not strings.
            For Each a As Long In MyParams.AutoAddServices
                JSONw.writer.WriteValue(a)
            Next
            JSONw.EndArray()
            params = Nothing 'очищаем память
            JSONw.EndObject(1)
            tmp_string = JSONw.RedadToEnd

            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777711000, 'conf_usersadd',110,'" & tmp_string.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the server IP, the two no-money web cap targets and the accident-mode settings, and
    ''' queues row 777777711100 with type 111.
    ''' </summary>
    Public Sub Config_WEBcaps(ByRef SQL_A As List(Of String))
        Try
            Dim JSONw As New MyJSONwriter
            Dim tmp_string As String
            Dim params As Settings = MyParams
            JSONw.AddParam("id", 777777711100)
            JSONw.AddParam("Server_IP", params.Server_IP, True)
            ' The keys NoMoneyToWeb and NoMoneyToWeb2 differ in case from the properties
            ' NoMoneyToWEB and NoMoneyToWEB2. Readers see the JSON spelling.
            JSONw.AddParam("NoMoneyToWeb", params.NoMoneyToWEB)
            JSONw.AddParam("WEB_CapIP", params.WEB_CapIP, True)
            JSONw.AddParam("WEB_CapPort", params.WEB_CapPort)
            JSONw.AddParam("WebCapNew", params.WebCapNew)
            JSONw.AddParam("NoMoneyToWeb2", params.NoMoneyToWEB2)
            JSONw.AddParam("WEB_CapIP2", params.WEB_CapIP2, True)
            JSONw.AddParam("WEB_CapPort2", params.WEB_CapPort2)

            JSONw.AddParam("UseAccidentMode", params.UseAccidentMode)
            JSONw.AddParam("AccidentInformation", params.AccidentInformation, True)
            ' Linked ids go into the array as numbers, unlike the string form used in the finance
            ' group.
            JSONw.StartArray("AccidentLinkedGUIDs")
            For Each a As Long In MyParams.AccidentLinkedGUIDs
                JSONw.writer.WriteValue(a)
            Next
            JSONw.EndArray()

            JSONw.AddParam("UseAccidentSpeed", params.UseAccidentSpeed)
            JSONw.AddParam("AccidentSpeedType", params.AccidentSpeedType)
            JSONw.AddParam("AccidentSpeedValue", params.AccidentSpeedValue)
            JSONw.AddParam("AccidentUseAutoDisable", params.AccidentUseAutoDisable)
            ' The custom format keeps the date and a 24-hour time to the minute, with T as a
            ' literal separator. Seconds are dropped, so a time of 09:05:47 appears as T09:05
            ' after the date part.
            JSONw.AddParam("AccidentModeEndTime", params.AccidentModeEndTime.ToString("yyyy-MM-ddTHH:mm"), True)

            params = Nothing 'очищаем память
            JSONw.EndObject(1)
            tmp_string = JSONw.RedadToEnd

            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777711100, 'conf_webcaps',111,'" & tmp_string.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects logging, update and backup-destination settings (email, FTP or SFTP, local folder)
    ''' together with the backup schedule, and queues row 777777711200 with type 112.
    ''' </summary>
    Public Sub Config_LogsBackupsUpdates(ByRef SQL_A As List(Of String))
        Try
            Dim JSONw As New MyJSONwriter
            Dim tmp_string As String
            Dim params As Settings = MyParams
            JSONw.AddParam("id", 777777711200)
            JSONw.AddParam("WriteLogs", params.WriteLogs)
            JSONw.AddParam("MaxLogFileSize", params.MaxLogFileSize)
            JSONw.AddParam("MinSpaceForLogs", params.MinSpaceForLogs)
            JSONw.AddParam("UseFullLogs", params.UseFullLogs)
            JSONw.AddParam("AnonymStat", params.AnonymStat)
            JSONw.AddParam("CheckUpdates", params.CheckUpdates)
            JSONw.AddParam("EverydayUpdates", params.EverydayUpdates)
            JSONw.AddParam("BetaUpdate", params.BetaUpdate)
            JSONw.AddParam("BackupToEmail", params.BackupToEmail)
            JSONw.AddParam("BackUpName", params.BackUpName, True)
            JSONw.AddParam("Backup_FTP", params.Backup_FTP)

            JSONw.AddParam("Backup_FTP_Path", params.Backup_FTP_Path, True)
            JSONw.AddParam("Backup_FTP_Login", params.Backup_FTP_Login, True)
            JSONw.AddParam("Backup_FTP_Pass", params.Backup_FTP_Pass, True)
            JSONw.AddParam("Backup_FTP_PassiveMode", params.Backup_FTP_PassiveMode)
            JSONw.AddParam("FTP_BackupUseSFTP", params.FTP_BackupUseSFTP)
            JSONw.AddParam("FTP_BackupSFTPpath", params.FTP_BackupSFTPpath, True)

            JSONw.AddParam("BackupToFolder", params.BackupToFolder)
            JSONw.AddParam("BackupFolderPath", params.BackupFolderPath, True)

            ' BackupTime is converted to text with CStr before it is written.
            JSONw.AddParam("BackupTime", CStr(params.BackupTime), True)
            JSONw.AddParam("BackUPsaveTime", params.BackUPsaveTime)
            JSONw.AddParam("UseDBBackup", params.UseDBBackup)
            JSONw.AddParam("UseObjectsDBbackup", params.UseObjectsDBbackup)

            ' Writes the same AccidentLinkedGUIDs list that the web caps group writes, again as
            ' numbers.
            JSONw.StartArray("AccidentLinkedGUIDs")
            For Each a As Long In MyParams.AccidentLinkedGUIDs
                JSONw.writer.WriteValue(a)
            Next
            JSONw.EndArray()

            params = Nothing 'очищаем память
            JSONw.EndObject(1)
            tmp_string = JSONw.RedadToEnd

            ' Uses the same escaping and upsert pattern as the other groups, under its own id,
            ' name and type.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (777777711200, 'conf_logs_backups_updates',112,'" & tmp_string.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


End Class
End Namespace
