' Turns the online-payment settings into one JSON object and appends to the caller's list a MySQL
' upsert that stores it in one system_objects row. A single writer gets every key in a fixed
' order: the provider blocks first, then the SMS and e-mail payment blocks, then more provider
' blocks. Each block is a run of scalar keys plus arrays written one element at a time. Only after
' the last array closes does the method touch shared state: it sets NeedToUpdate_PaymentParams
' when SVCc is set, clears MyParams.PaymentParamsInitialized, and calls ReadPaymentParams and then
' UpdGroupsInDB2. After that, the top-level object is closed, its text is escaped for a
' single-quoted SQL literal and placed in the statement. The one Try block covers all of these
' steps, including the shared-state changes, the reload and the append.
Namespace ZentaLia
Partial Class NewWeb
    ''' <summary>
    ''' Builds the whole online-payment configuration as one JSON object and queues one upsert
    ''' statement for it into SQL_A. Nothing is executed here; the caller runs the statements in
    ''' SQL_A. Before queuing, it also reloads the payment parameters and refreshes the groups. Any
    ''' exception is logged and swallowed, so the caller gets no signal. If the failure happens
    ''' before the statement is added, SQL_A is left unchanged.
    ''' </summary>
    Public Sub Config_Online_Payments(ByRef SQL_A As List(Of String))
        ' An exception from any step ends the method at the Catch, including one from the reload
        ' or the group refresh. If ReadPaymentParams or UpdGroupsInDB2 throws,
        ' NeedToUpdate_PaymentParams and PaymentParamsInitialized have already been changed, but
        ' no statement is queued. The caller's list and those flags can therefore disagree after a
        ' failed call.
        Try
            ' A new writer is made on each call, so no keys or open arrays from an earlier call
            ' reach this object. Every StartArray and StartObject below is matched by an EndArray
            ' or EndObject on this same writer before the text is read.
            Dim JsonService = New MyJSONwriter
            ' Every argument passed to the writer below is evaluated before ReadPaymentParams is
            ' called. The values handed over are therefore those held when this method began, not
            ' those produced by the reload.
            Dim CurrCfg = MyParams
            ' This id must stay equal to the id literal in the INSERT below. Both name the same
            ' system_objects row, and changing one without the other splits the configuration
            ' across two rows.
            JsonService.AddParam("id", 777777710700)


            ' The providers follow one pattern: an on/off flag, commissions, title settings,
            ' minimum amount, linked GUIDs, IP-filter flag and allowed-IP list. The keys written
            ' here are what stored records contain, so renaming a key leaves existing records
            ' without a value under the new name.
            JsonService.AddParam("UseSberbank", CurrCfg.UseSberbank)
            ' Every "Items" array in this method is opened and closed with nothing between, so the
            ' key is always present and always empty.
            JsonService.StartArray("SberbankItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            ' Sberbank stores two commission values under separate keys, one without a suffix and
            ' one ending in 2. Both go through the same path as flags and numbers, and this method
            ' stores them as given, with no arithmetic or check that relates one to the other.
            JsonService.AddParam("OnlinePayComm_Sberbank", CurrCfg.OnlinePayComm_Sberbank)
            JsonService.AddParam("OnlinePayComm_Sberbank2", CurrCfg.OnlinePayComm_Sberbank2)
            JsonService.AddParam("UseSberbankStdTitle", CurrCfg.UseSberbankStdTitle)
            ' String values are written with True as the third argument, while flags and numbers
            ' are written without it. Keep that split when adding fields.
            JsonService.AddParam("SberbankTitle", CurrCfg.SberbankTitle, True)
            ' The minimum payment is passed on with no range check, so zero or a negative value
            ' reaches the record as it stands.
            JsonService.AddParam("Sberbank_MinPlat", CurrCfg.Sberbank_MinPlat)
            JsonService.StartArray("SberbankLinkedTo")
            ' GUIDs are stored as their string form, in the order the list holds them. An empty
            ' list still produces an empty array, so the key is always present.
            For Each SberbankLink In CurrCfg.Sberbank_LinkedGUIDs
                JsonService.writer.WriteValue(SberbankLink.ToString)
            Next
            JsonService.EndArray()
            ' The filter flag and the allowed-IP list are stored independently. The list is
            ' written in full even when the flag is False, so the entries stay in the record while
            ' filtering is switched off.
            JsonService.AddParam("UseSberbankIPFilter", CurrCfg.UseSberbankIPFilter)
            JsonService.StartArray("SberbankAllowedIP")
            ' Zero-length entries are dropped, so blank lines in the IP list never reach the
            ' record. An entry that is Nothing throws on .Length. The Catch below then logs it and
            ' no statement is queued.
            For Each xSTR As String In CurrCfg.SberbankAllowedIP
                ' Only the length is tested, so an entry made of spaces is kept unchanged. With
                ' entries A, "" and B, the array gets A and B, in that order.
                If xSTR.Length > 0 Then
                    ' xSTR is already a String, so ToString passes the same text through
                    ' unchanged.
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The OSMP_SBRF block has no title, minimum, linked GUIDs or Items keys. It writes its
            ' filter flag before its commission, the reverse of the Sberbank order. All of its
            ' keys carry the _SBRF suffix, so they never clash with the plain OSMP keys written
            ' later.
            JsonService.AddParam("UseOSMP_SBRF", CurrCfg.UseOSMP_SBRF)
            JsonService.AddParam("UseOSMPIPFilter_SBRF", CurrCfg.UseOSMPIPFilter_SBRF)
            JsonService.AddParam("OnlinePayComm_OSMP_SBRF", CurrCfg.OnlinePayComm_OSMP_SBRF)
            JsonService.StartArray("OSMPAllowedIP_SBRF")
            ' This loop applies the same blank-skipping rule as the Sberbank list. It is repeated
            ' separately in every block, so a change to that rule has to be made in each of the
            ' loops.
            For Each xSTR As String In CurrCfg.OSMPAllowedIP_SBRF
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' YaKassa stores three OnlinePayComm keys: one without a suffix, one ending in 2 and
            ' one ending in 3. Each comes from the property of the same name and is written
            ' without the string flag.
            JsonService.AddParam("UseYaKassa", CurrCfg.UseYaKassa)
            JsonService.StartArray("YaKassaItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_YaKassa", CurrCfg.OnlinePayComm_YaKassa)
            JsonService.AddParam("OnlinePayComm_YaKassa2", CurrCfg.OnlinePayComm_YaKassa2)
            JsonService.AddParam("OnlinePayComm_YaKassa3", CurrCfg.OnlinePayComm_YaKassa3)
            ' The key is UseYaKassaStdTitle while the value comes from UseYandexKassaStdTitle. The
            ' JSON key is the stored name, so the property can be renamed without touching the
            ' key, but not the other way round.
            JsonService.AddParam("UseYaKassaStdTitle", CurrCfg.UseYandexKassaStdTitle)
            JsonService.AddParam("YaKassaTitle", CurrCfg.YandexKassaTitle, True)
            ' Unlike Sberbank, YaKassa writes no minimum payment key. Its links come from
            ' YaKassa_LinkedGUIDs.
            JsonService.StartArray("YaKassaLinkedTo")
            For Each YandexKlink In CurrCfg.YaKassa_LinkedGUIDs
                JsonService.writer.WriteValue(YandexKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UseYaKassaIPFilter", CurrCfg.UseYaKassaIPFilter)
            JsonService.StartArray("YaKassaAllowedIP")
            For Each xSTR As String In CurrCfg.YaKassaAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The Ya keys use the short Ya prefix, while their properties use Yandex or YaMoney
            ' names. For example, UseYaIPFilter is read from UseYandexIPFilter and YaAllowedIP
            ' from YandexAllowedIP.
            JsonService.AddParam("UseYa", CurrCfg.UseYa)
            JsonService.StartArray("YaItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_Ya", CurrCfg.OnlinePayComm_Ya)
            JsonService.AddParam("OnlinePayComm_Ya2", CurrCfg.OnlinePayComm_Ya2)
            ' A provider commission is stored alongside the two OnlinePayComm values. As with
            ' every commission here, the method only stores it; no value is combined with another.
            JsonService.AddParam("Ya_ProviderComission", CurrCfg.Ya_ProviderComission)
            JsonService.AddParam("UseYaStdTitle", CurrCfg.UseYandexStdTitle)
            JsonService.AddParam("YaTitle", CurrCfg.YandexTitle, True)
            JsonService.AddParam("Ya_MinPlat", CurrCfg.Ya_MinPlat)
            JsonService.StartArray("YaLinkedTo")
            ' The links for this block come from YaMoney_LinkedGUIDs, a different list from the
            ' one used in the YaKassa block. The two blocks can therefore hold different GUIDs.
            For Each YandexDKlink In CurrCfg.YaMoney_LinkedGUIDs
                JsonService.writer.WriteValue(YandexDKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UseYaIPFilter", CurrCfg.UseYandexIPFilter)
            JsonService.StartArray("YaAllowedIP")
            For Each xSTR As String In CurrCfg.YandexAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The Tinkoff minimum key is TinkoffMinPlat, with no underscore, while Sberbank uses
            ' Sberbank_MinPlat. Key spellings differ from block to block, and each must be kept
            ' exactly as written so stored records still match.
            JsonService.AddParam("UseTinkoff", CurrCfg.UseTinkoff)
            JsonService.StartArray("TinkoffItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_Tinkoff", CurrCfg.OnlinePayComm_Tinkoff)
            JsonService.AddParam("OnlinePayComm_Tinkoff2", CurrCfg.OnlinePayComm_Tinkoff2)
            JsonService.AddParam("UseTinkoffStdTitle", CurrCfg.UseTinkoffStdTitle)
            JsonService.AddParam("TinkoffTitle", CurrCfg.TinkoffTitle, True)
            JsonService.AddParam("TinkoffMinPlat", CurrCfg.TinkoffMinPlat)
            JsonService.StartArray("TinkoffLinkedTo")
            For Each TinkoffKlink In CurrCfg.Tinkoff_LinkedGUIDs
                JsonService.writer.WriteValue(TinkoffKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UseTinkoffIPFilter", CurrCfg.UseTinkoffIPFilter)
            JsonService.StartArray("TinkoffAllowedIP")
            For Each xSTR As String In CurrCfg.TinkoffAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The plain OSMP block has its own flag, commission, filter flag and IP list. None of
            ' its keys is shared with the OSMP_SBRF or Qiwi blocks, even though the prefixes
            ' overlap.
            JsonService.AddParam("UseOSMP", CurrCfg.UseOSMP)
            JsonService.AddParam("OnlinePayComm_OSMP", CurrCfg.OnlinePayComm_OSMP)
            JsonService.AddParam("UseOSMPIPFilter", CurrCfg.UseOSMPIPFilter)
            JsonService.StartArray("OSMPAllowedIP")
            For Each xSTR As String In CurrCfg.OSMPAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            JsonService.AddParam("UseiDRAM", CurrCfg.UseiDRAM)
            JsonService.AddParam("OnlinePayComm_iDRAM", CurrCfg.OnlinePayComm_iDRAM)
            JsonService.AddParam("UseiDRAMIPFilter", CurrCfg.UseiDRAMIPFilter)
            JsonService.StartArray("iDRAMAllowedIP")
            For Each xSTR As String In CurrCfg.iDRAMAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            JsonService.AddParam("UseQiwi", CurrCfg.UseQiwi)
            ' Stored as a string, not a number, so an identifier with leading zeros keeps them.
            JsonService.AddParam("OSMP_Qiwi_ProviderID", CurrCfg.OSMP_Qiwi_ProviderID, True)
            ' This Qiwi commission key keeps the OSMP prefix, like the filter flag and IP list
            ' after it. Only the on/off flag is named UseQiwi.
            JsonService.AddParam("OnlinePayComm_OSMP_Qiwi", CurrCfg.OnlinePayComm_OSMP_Qiwi)
            JsonService.AddParam("UseOSMPIPFilter_Qiwi", CurrCfg.UseOSMPIPFilter_Qiwi)
            JsonService.StartArray("OSMPAllowedIP_Qiwi")
            For Each xSTR As String In CurrCfg.OSMPAllowedIP_Qiwi
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' QiwiBox is the only block here that writes linked GUIDs but no IP-filter flag and no
            ' allowed-IP list. It also writes no Items array and no minimum payment.
            JsonService.AddParam("UseQiwiBox", CurrCfg.UseQiwiBox)
            JsonService.AddParam("OnlinePayComm_QIWI", CurrCfg.OnlinePayComm_QIWI)
            ' The purse is written as a string, while QiwiBox_ID on the next line is written as a
            ' number.
            JsonService.AddParam("QiwiPurse", CurrCfg.QiwiPurse, True)
            JsonService.AddParam("QiwiBox_ID", CurrCfg.QiwiBox_ID)
            JsonService.AddParam("UseQiwiBoxStdTitle", CurrCfg.UseQiwiBoxStdTitle)
            JsonService.AddParam("QiwiBoxTitle", CurrCfg.QiwiBoxTitle, True)
            JsonService.StartArray("QiwiBoxLinkedTo")
            For Each QiwiBKlink In CurrCfg.QiwiBox_LinkedGUIDs
                JsonService.writer.WriteValue(QiwiBKlink.ToString)
            Next
            JsonService.EndArray()


            ' The on/off key has an underscore (Use_ROBOKASSA), while the title, filter and IP
            ' keys do not. The property names differ again, for example ROBOKASSA_Title and
            ' Use_ROBOKASSA_IPFilter, so match each key to its property by reading its own line.
            JsonService.AddParam("Use_ROBOKASSA", CurrCfg.Use_ROBOKASSA)
            JsonService.StartArray("ROBOKASSAItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_ROBOKASSA", CurrCfg.OnlinePayComm_ROBOKASSA)
            JsonService.AddParam("OnlinePayComm_ROBOKASSA2", CurrCfg.OnlinePayComm_ROBOKASSA2)
            JsonService.AddParam("ROBOKASSA_ProviderComission", CurrCfg.ROBOKASSA_ProviderComission)
            JsonService.AddParam("UseROBOKASSAStdTitle", CurrCfg.UseROBOKASSAStdTitle)
            JsonService.AddParam("ROBOKASSATitle", CurrCfg.ROBOKASSA_Title, True)
            JsonService.StartArray("ROBOKASSALinkedTo")
            For Each ROBOKASSAKlink In CurrCfg.ROBOKASSA_LinkedGUIDs
                JsonService.writer.WriteValue(ROBOKASSAKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UseROBOKASSAIPFilter", CurrCfg.Use_ROBOKASSA_IPFilter)
            JsonService.StartArray("ROBOKASSAAllowedIP")
            For Each xSTR As String In CurrCfg.ROBOKASSA_AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' PSB keeps one commission value and a minimum written as PSB_MinPlat, with the same
            ' layout as the Sberbank block otherwise: flag, empty Items, title pair, minimum,
            ' links, filter flag and IPs.
            JsonService.AddParam("UsePSB", CurrCfg.UsePSB)
            JsonService.StartArray("PSBItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_PSB", CurrCfg.OnlinePayComm_PSB)
            JsonService.AddParam("UsePSBStdTitle", CurrCfg.UsePSBStdTitle)
            JsonService.AddParam("PSBTitle", CurrCfg.PSBTitle, True)
            JsonService.AddParam("PSB_MinPlat", CurrCfg.PSB_MinPlat)
            JsonService.StartArray("PSBLinkedTo")
            For Each PSBlink In CurrCfg.PSB_LinkedGUIDs
                JsonService.writer.WriteValue(PSBlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UsePSBIPFilter", CurrCfg.UsePSBIPFilter)
            JsonService.StartArray("PSBAllowedIP")
            For Each xSTR As String In CurrCfg.PSBAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Alphabank has the same shape as PSB: one commission, title pair, an underscored
            ' minimum key, links, filter flag and IP list.
            JsonService.AddParam("UseAlphabank", CurrCfg.UseAlphabank)
            JsonService.StartArray("AlphabankItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_Alphabank", CurrCfg.OnlinePayComm_Alphabank)
            JsonService.AddParam("UseAlphabankStdTitle", CurrCfg.UseAlphabankStdTitle)
            JsonService.AddParam("AlphabankTitle", CurrCfg.AlphabankTitle, True)
            JsonService.AddParam("Alphabank_MinPlat", CurrCfg.Alphabank_MinPlat)
            JsonService.StartArray("AlphabankLinkedTo")
            For Each Alphlink In CurrCfg.Alphabank_LinkedGUIDs
                JsonService.writer.WriteValue(Alphlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UseAlphabankIPFilter", CurrCfg.UseAlphabankIPFilter)
            JsonService.StartArray("AlphabankAllowedIP")
            For Each xSTR As String In CurrCfg.AlphabankAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The keys spell PayAnyWay with a capital W, while the properties spell PayAnyway. The
            ' key text is stored exactly as written here.
            JsonService.AddParam("UsePayAnyWay", CurrCfg.UsePayAnyway)
            JsonService.StartArray("PayAnyWayItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_PayAnyWay", CurrCfg.OnlinePayComm_PayAnyway)
            JsonService.AddParam("UsePayAnyWayStdTitle", CurrCfg.UsePayAnywayStdTitle)
            JsonService.AddParam("PayAnyWayTitle", CurrCfg.PayAnywayTitle, True)
            JsonService.AddParam("PayAnyWay_MinPlat", CurrCfg.PayAnyway_MinPlat)
            JsonService.StartArray("PayAnyWayLinkedTo")
            For Each Payanylink In CurrCfg.PayAnyway_LinkedGUIDs
                JsonService.writer.WriteValue(Payanylink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UsePayAnyWayIPFilter", CurrCfg.UsePayAnywayIPFilter)
            JsonService.StartArray("PayAnyWayAllowedIP")
            For Each xSTR As String In CurrCfg.PayAnyway_AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' PayKeeper follows the PSB layout. Its minimum and IP properties carry an underscore
            ' (PayKeeper_MinPlat, PayKeeper_AllowedIP), and its keys use PayKeeper_MinPlat and
            ' PayKeeperAllowedIP.
            JsonService.AddParam("UsePayKeeper", CurrCfg.UsePayKeeper)
            JsonService.StartArray("PayKeeperItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_PayKeeper", CurrCfg.OnlinePayComm_PayKeeper)
            JsonService.AddParam("UsePayKeeperStdTitle", CurrCfg.UsePayKeeperStdTitle)
            JsonService.AddParam("PayKeeperTitle", CurrCfg.PayKeeperTitle, True)
            JsonService.AddParam("PayKeeper_MinPlat", CurrCfg.PayKeeper_MinPlat)
            JsonService.StartArray("PayKeeperLinkedTo")
            For Each Paykeeplink In CurrCfg.PayKeeper_LinkedGUIDs
                JsonService.writer.WriteValue(Paykeeplink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UsePayKeeperIPFilter", CurrCfg.UsePayKeeperIPFilter)
            JsonService.StartArray("PayKeeperAllowedIP")
            For Each xSTR As String In CurrCfg.PayKeeper_AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' KASService writes only the four core keys: on/off flag, commission, filter flag and
            ' IP list. It has no Items array, title, minimum or links.
            JsonService.AddParam("UseKASService", CurrCfg.UseKASService)
            JsonService.AddParam("OnlinePayComm_KASService", CurrCfg.OnlinePayComm_KASService)
            JsonService.AddParam("UseKASServiceIPFilter", CurrCfg.UseKASServiceIPFilter)
            JsonService.StartArray("KASServiceAllowedIP")
            For Each xSTR As String In CurrCfg.KASServiceAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' NonStop adds two string keys, a service and a secret code, both with the string
            ' flag, between its commission and its filter flag.
            JsonService.AddParam("UseNonStop", CurrCfg.UseNonStop)
            JsonService.AddParam("OnlinePayComm_NonStop", CurrCfg.OnlinePayComm_NonStop)
            JsonService.AddParam("NonStop_Service", CurrCfg.NonStop_Service, True)
            JsonService.AddParam("NonStop_SecretCode", CurrCfg.NonStop_SecretCode, True)
            JsonService.AddParam("UseNonStopIPFilter", CurrCfg.UseNonStopIPFilter)
            JsonService.StartArray("NonStopAllowedIP")
            For Each xSTR As String In CurrCfg.NonStopAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' CitypaySU has a minimum payment key but no title or links. Its filter key is spelled
            ' UseCityPaySUIPFilter, with a capital P, while its other keys use Citypay.
            JsonService.AddParam("UseCitypaySU", CurrCfg.UseCitypaySU)
            JsonService.AddParam("OnlinePayComm_CitypaySU", CurrCfg.OnlinePayComm_CitypaySU)
            JsonService.AddParam("CitypaySU_MinPlat", CurrCfg.CitypaySU_MinPlat)
            JsonService.AddParam("UseCityPaySUIPFilter", CurrCfg.UseCityPaySUIPFilter)
            JsonService.StartArray("CitypaySUAllowedIP")
            For Each xSTR As String In CurrCfg.CitypaySUAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            JsonService.AddParam("UseTelCell", CurrCfg.UseTelCell)
            JsonService.AddParam("OnlinePayComm_TelCell", CurrCfg.OnlinePayComm_TelCell)
            JsonService.AddParam("UseTelCellIPFilter", CurrCfg.UseTelCellIPFilter)
            JsonService.StartArray("TelCellAllowedIP")
            For Each xSTR As String In CurrCfg.TelCellAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Citypay is a separate block from CitypaySU, with separate keys. This one stores
            ' service and secret-code strings where the other stores a minimum. Its filter key is
            ' UseCitypayIPFilter, read from UseCityPayIPFilter.
            JsonService.AddParam("UseCitypay", CurrCfg.UseCitypay)
            JsonService.AddParam("OnlinePayComm_Citypay", CurrCfg.OnlinePayComm_Citypay)
            JsonService.AddParam("Citypay_Service", CurrCfg.Citypay_Service, True)
            JsonService.AddParam("Citypay_SecretCode", CurrCfg.Citypay_SecretCode, True)
            JsonService.AddParam("UseCitypayIPFilter", CurrCfg.UseCityPayIPFilter)
            JsonService.StartArray("CitypayAllowedIP")
            For Each xSTR As String In CurrCfg.CitypayAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' LugaPay and City24 after it each write only the four core keys, in the same order as
            ' KASService.
            JsonService.AddParam("UseLugaPay", CurrCfg.UseLugaPay)
            JsonService.AddParam("OnlinePayComm_LugaPay", CurrCfg.OnlinePayComm_LugaPay)
            JsonService.AddParam("UseLugaPayIPFilter", CurrCfg.UseLugaPayIPFilter)
            JsonService.StartArray("LugaPayAllowedIP")
            For Each xSTR As String In CurrCfg.LugaPayAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            JsonService.AddParam("UseCity24", CurrCfg.UseCity24)
            JsonService.AddParam("OnlinePayComm_City24", CurrCfg.OnlinePayComm_City24)
            JsonService.AddParam("UseCity24IPFilter", CurrCfg.UseCity24IPFilter)
            JsonService.StartArray("City24AllowedIP")
            For Each xSTR As String In CurrCfg.City24AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' MobiDRAM writes its token as a string ahead of its commission. The token key has an
            ' underscore (MobiDRAM_Token), and the IP properties use MobiDram casing.
            JsonService.AddParam("UseMobiDRAM", CurrCfg.UseMobiDRAM)
            JsonService.AddParam("MobiDRAM_Token", CurrCfg.MobiDRAM_Token, True)
            JsonService.AddParam("OnlinePayComm_MobiDRAM", CurrCfg.OnlinePayComm_MobiDRAM)
            JsonService.AddParam("UseMobiDRAMIPFilter", CurrCfg.UseMobiDramIPFilter)
            JsonService.StartArray("MobiDRAMAllowedIP")
            For Each xSTR As String In CurrCfg.MobiDramAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The HayPost token key is HayPostToken, with no underscore, unlike MobiDRAM_Token.
            ' Both are written with the string flag.
            JsonService.AddParam("UseHayPost", CurrCfg.UseHayPost)
            JsonService.AddParam("HayPostToken", CurrCfg.HayPostToken, True)
            JsonService.AddParam("OnlinePayComm_HayPost", CurrCfg.OnlinePayComm_HayPost)
            JsonService.AddParam("UseHayPostIPFilter", CurrCfg.UseHayPostIPFilter)
            JsonService.StartArray("HayPostAllowedIP")
            For Each xSTR As String In CurrCfg.HayPostAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The EasyPaySU service id is written as a string, like the shop id below. A
            ' numeric-looking id therefore stays text in the record.
            JsonService.AddParam("UseEasyPaySU", CurrCfg.UseEasypaySU)
            JsonService.AddParam("EasyPaySUServiceID", CurrCfg.EasyPayServiceID, True)
            JsonService.AddParam("OnlinePayComm_EasyPaySU", CurrCfg.OnlinePayComm_EasypaySU)
            ' EasyPaySU keys are filled from EasyPay-named properties. Only the key names on the
            ' left matter to stored records.
            JsonService.AddParam("EasyPaySUInWEB", CurrCfg.EasyPayInWEB)
            JsonService.AddParam("EasyPaySUShopID", CurrCfg.EasyPayShopID, True)

            JsonService.AddParam("UseEasyPaySUStdTitle", CurrCfg.UseEasyPayStdTitle)
            JsonService.AddParam("EasyPaySUTitle", CurrCfg.EasyPayTitle, True)
            JsonService.AddParam("EasyPaySU_MinPlat", CurrCfg.EasyPay_MinPlat)
            ' Both bounds are stored as given. Nothing here checks that the minimum is not above
            ' the maximum.
            JsonService.AddParam("EasyPaySU_MaxPlat", CurrCfg.EasyPay_MaxPlat)

            JsonService.AddParam("UseEasyPaySUIPFilter", CurrCfg.UseEasyPayIPFilter)
            JsonService.StartArray("EasyPaySUAllowedIP")
            For Each xSTR As String In CurrCfg.EasyPayAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Krasplat stores two secret-word strings under separate keys, one without a suffix
            ' and one ending in 2, before its commission.
            JsonService.AddParam("UseKrasplat", CurrCfg.UseKrasplat)
            JsonService.AddParam("KrasplatSecretWord", CurrCfg.KrasplatSecretWord, True)
            JsonService.AddParam("KrasplatSecretWord2", CurrCfg.KrasplatSecretWord2, True)
            JsonService.AddParam("OnlinePayComm_Krasplat", CurrCfg.OnlinePayComm_Krasplat)
            JsonService.AddParam("UseKrasplatIPFilter", CurrCfg.UseKrasplatIPFilter)
            JsonService.StartArray("KrasplatAllowedIP")
            For Each xSTR As String In CurrCfg.KrasplatAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The login, password and service id all go through the string flag. Gorod74_MinPlat
            ' is read from Gorod74MinPlat, and the allowed-IP key has no underscore, while its
            ' property Gorod74_AllowedIP has one.
            JsonService.AddParam("UseGorod74", CurrCfg.UseGorod74)
            JsonService.AddParam("Gorod74Login", CurrCfg.Gorod74Login, True)
            JsonService.AddParam("Gorod74Password", CurrCfg.Gorod74Password, True)
            JsonService.AddParam("Gorod74ServiceID", CurrCfg.Gorod74ServiceID, True)
            JsonService.AddParam("Gorod74_MinPlat", CurrCfg.Gorod74MinPlat)
            JsonService.AddParam("UseGorod74StdTitle", CurrCfg.UseGorod74StdTitle)
            JsonService.AddParam("Gorod74Title", CurrCfg.Gorod74Title, True)
            JsonService.AddParam("OnlinePayComm_Gorod74", CurrCfg.OnlinePayComm_Gorod74)
            JsonService.AddParam("UseGorod74IPFilter", CurrCfg.UseGorod74IPFilter)
            JsonService.StartArray("Gorod74AllowedIP")
            For Each xSTR As String In CurrCfg.Gorod74_AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()
            ' For this provider the linked GUIDs come after the allowed-IP list. Key order does
            ' not matter to a JSON object reader, so this ordering carries no meaning.
            JsonService.StartArray("Gorod74LinkedTo")
            For Each Gorod74Klink In CurrCfg.Gorod74_LinkedGUIDs
                JsonService.writer.WriteValue(Gorod74Klink.ToString)
            Next
            JsonService.EndArray()


            ' The commission key is OnlinePayComm_Comepay, but it is read from
            ' OnlinePayComm_Compay, with no e. Only the key text matters to stored records.
            JsonService.AddParam("UseComepay", CurrCfg.UseComepay)
            JsonService.AddParam("ComepaySecretWord", CurrCfg.ComepaySecretWord, True)
            JsonService.AddParam("OnlinePayComm_Comepay", CurrCfg.OnlinePayComm_Compay)
            JsonService.AddParam("UseComepayIPFilter", CurrCfg.UseComepayIPFilter)
            JsonService.StartArray("ComepayAllowedIP")
            For Each xSTR As String In CurrCfg.ComepayAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Onpay writes an e-mail string right after its empty Items array. Its other keys
            ' follow the Ya block layout: two commissions, a provider commission, the title pair,
            ' the minimum, links, the filter flag and the IP list.
            JsonService.AddParam("UseOnpay", CurrCfg.UseOnpay)
            JsonService.StartArray("OnpayItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("Onpay_Email", CurrCfg.Onpay_Email, True)
            JsonService.AddParam("OnlinePayComm_Onpay", CurrCfg.OnlinePayComm_Onpay)
            JsonService.AddParam("OnlinePayComm_Onpay2", CurrCfg.OnlinePayComm_Onpay2)
            JsonService.AddParam("Onpay_ProviderComission", CurrCfg.Onpay_ProviderComission)
            JsonService.AddParam("UseOnpayStdTitle", CurrCfg.UseOnpayStdTitle)
            JsonService.AddParam("OnpayTitle", CurrCfg.OnpayTitle, True)
            JsonService.AddParam("Onpay_MinPlat", CurrCfg.Onpay_MinPlat)
            JsonService.StartArray("OnpayLinkedTo")
            For Each OnPaykeeplink In CurrCfg.Onpay_LinkedGUIDs
                JsonService.writer.WriteValue(OnPaykeeplink.ToString)
            Next
            JsonService.EndArray()
            JsonService.AddParam("UseOnpayIPFilter", CurrCfg.UseOnpayIPFilter)
            JsonService.StartArray("OnpayAllowedIP")
            For Each xSTR As String In CurrCfg.OnpayAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Click2IdentOptions is written without the string flag, so it goes the same way as
            ' flags and numbers. PrivatIdentOptions in the Privat24 block is stored the same way.
            ' The commission key here is OnlinePayComm_2Click, with the digit first.
            JsonService.AddParam("UseClick2", CurrCfg.UseClick2)
            JsonService.AddParam("UseClick2IPFilter", CurrCfg.UseClick2IPFilter)
            JsonService.AddParam("Click2CompanyID", CurrCfg.Click2CompanyID, True)
            JsonService.AddParam("Click2ServiceID", CurrCfg.Click2ServiceID, True)
            JsonService.AddParam("Click2ServiceName", CurrCfg.Click2ServiceName, True)
            JsonService.AddParam("OnlinePayComm_2Click", CurrCfg.OnlinePayComm_2Click)
            JsonService.AddParam("Click2IdentOptions", CurrCfg.Click2IdentOptions)
            JsonService.StartArray("Click2AllowedIP")
            For Each xSTR As String In CurrCfg.Click2AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Privat24 stores three identifying strings (service name, service id and company id),
            ' a token string, and Privat24InWEB, written without the string flag like
            ' EasyPaySUInWEB.
            JsonService.AddParam("UsePrivat24", CurrCfg.UsePrivat24)
            JsonService.AddParam("Privat24ServiceName", CurrCfg.Privat24ServiceName, True)
            JsonService.AddParam("Privat24ServiceID", CurrCfg.Privat24ServiceID, True)
            JsonService.AddParam("Privat24CompanyID", CurrCfg.Privat24CompanyID, True)
            JsonService.AddParam("OnlinePayComm_Privat24", CurrCfg.OnlinePayComm_Privat24)
            JsonService.AddParam("Privat24InWEB", CurrCfg.Privat24InWEB)
            JsonService.AddParam("Privat24_Token", CurrCfg.Privat24_Token, True)
            JsonService.AddParam("Privat24_MinPlat", CurrCfg.Privat24_MinPlat)
            JsonService.AddParam("UsePrivat24StdTitle", CurrCfg.UsePrivat24StdTitle)
            JsonService.AddParam("Privat24Title", CurrCfg.Privat24Title, True)
            JsonService.AddParam("PrivatIdentOptions", CurrCfg.PrivatIdentOptions)
            JsonService.AddParam("UsePrivat24IPFilter", CurrCfg.UsePrivat24IPFilter)
            JsonService.StartArray("Privat24AllowedIP")
            For Each xSTR As String In CurrCfg.Privat24AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' KASPI writes an Items array but no links, title or minimum. RNKB below has exactly
            ' the same shape.
            JsonService.AddParam("UseKASPI", CurrCfg.UseKASPI)
            JsonService.StartArray("KASPIItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_KASPI", CurrCfg.OnlinePayComm_KASPI)
            JsonService.AddParam("UseKASPIIPFilter", CurrCfg.UseKASPIIPFilter)
            JsonService.StartArray("KASPIAllowedIP")
            For Each xSTR As String In CurrCfg.KASPIAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            JsonService.AddParam("UseRNKB", CurrCfg.UseRNKB)
            JsonService.StartArray("RNKBItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("OnlinePayComm_RNKB", CurrCfg.OnlinePayComm_RNKB)
            JsonService.AddParam("UseRNKBIPFilter", CurrCfg.UseRNKBIPFilter)
            JsonService.StartArray("RNKBAllowedIP")
            For Each xSTR As String In CurrCfg.RNKBAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()

            ' SMS payment settings are not a provider block. They hold reading options, sender
            ' rules and per-parameter parsing rules.
            JsonService.AddParam("UseSMSPayment", CurrCfg.UseSMSPayment)
            ' Port and PIN go through the string flag, while the limit and read interval do not.
            ' Key casing switches between SMSPayment and SmsPayment and has to be kept exactly as
            ' written.
            JsonService.AddParam("OnlinePayComm_SMS", CurrCfg.OnlinePayComm_SMS)
            JsonService.AddParam("SMSPaymentComment", CurrCfg.SMSPaymentComment, True)
            JsonService.AddParam("SmsPayment_Port", CurrCfg.SmsPayment_Port, True)
            JsonService.AddParam("SmsPaymentLimit", CurrCfg.SmsPaymentLimit)
            JsonService.AddParam("SmsPaymentReadInterval", CurrCfg.SmsPaymentReadInterval)
            JsonService.AddParam("SMSPaymentPIN", CurrCfg.SMSPaymentPIN, True)
            JsonService.AddParam("SmsPaymentDeleteSmsAfterRead", CurrCfg.SmsPaymentDeleteSmsAfterRead)
            ' The trusted senders are collapsed into one comma-joined string rather than a JSON
            ' array. A sender containing a comma cannot be told apart from two senders once the
            ' string is split back.
            JsonService.AddParam("SmsPaymentTrustedSenders", MyJoin(MyParams.SmsPaymentTrustedSenders.ToArray, ","), True)
            JsonService.AddParam("SmsPaymentKeyWord", CurrCfg.SmsPaymentKeyWord, True)
            JsonService.StartArray("SmsPaymentItems")
            ' This is an index loop because three parallel lists are read at the same position.
            ' SmsPaymentReplacedChars and SmsPaymentRemovedChars must have an entry at every index
            ' where SmsPaymentParams is non-empty, or Item throws and the whole save is abandoned.
            ' With zero params, the array is written empty.
            For cntr = 0 To CurrCfg.SmsPaymentParams.Count - 1
                ' The test calls Length on the item, so a Nothing entry in SmsPaymentParams throws
                ' here instead of being skipped like a blank one.
                If CurrCfg.SmsPaymentParams.Item(cntr).Length > 0 Then
                    ' Each kept param becomes its own object inside the SmsPaymentItems array.
                    ' This StartObject pairs with the EndObject(1) below, which is the same
                    ' argument the top-level close uses.
                    JsonService.StartObject()
                    ' The id is the position in SmsPaymentParams, not a running count. Params "a",
                    ' "", "b" produce objects with ids 0 and 2, so ids can have gaps where blank
                    ' entries were skipped.
                    JsonService.AddParam("id", cntr)
                    ' The replaced and removed characters are written as strings for each
                    ' parameter. A zero-length entry in either list is still written, because only
                    ' the param itself is tested.
                    JsonService.AddParam("SmsPaymentParam", CurrCfg.SmsPaymentParams.Item(cntr), True)
                    JsonService.AddParam("SmsPaymentReplacedChar", CurrCfg.SmsPaymentReplacedChars.Item(cntr), True)
                    JsonService.AddParam("SmsPaymentRemovedChar", CurrCfg.SmsPaymentRemovedChars.Item(cntr), True)
                    JsonService.EndObject(1)
                End If
            Next
            JsonService.EndArray()


            ' EmailPaymentPOP3_Port is written without the string flag, while SmsPayment_Port uses
            ' it, so the two port keys are stored through different paths.
            JsonService.AddParam("UseEmailPayment", CurrCfg.UseEmailPayment)
            JsonService.AddParam("OnlinePayComm_Email", CurrCfg.OnlinePayComm_Email)
            JsonService.AddParam("EmailPaymentMinPayment", CurrCfg.EmailPaymentMinPayment)
            JsonService.AddParam("EmailPaymentComment", CurrCfg.EmailPaymentComment, True)
            ' The login, password and server go through the string flag. The SSL and
            ' delete-after-read settings and the limit do not.
            JsonService.AddParam("EmailPaymentPOP3_Login", CurrCfg.EmailPaymentPOP3_Login, True)
            JsonService.AddParam("EmailPaymentPOP3_Pass", CurrCfg.EmailPaymentPOP3_Pass, True)
            JsonService.AddParam("EmailPaymentReadInterval", CurrCfg.EmailPaymentReadInterval)
            JsonService.AddParam("EmailPaymentPOP3_Srv", CurrCfg.EmailPaymentPOP3_Srv, True)
            JsonService.AddParam("EmailPaymentPOP3_Port", CurrCfg.EmailPaymentPOP3_Port)
            JsonService.AddParam("EmailPaymentPOP3_SSL", CurrCfg.EmailPaymentPOP3_SSL)
            JsonService.AddParam("EmailPaymentDeleteMailAfterRead", CurrCfg.EmailPaymentDeleteMailAfterRead)
            JsonService.AddParam("EmailPaymentLimit", CurrCfg.EmailPaymentLimit)
            ' Stored the same way as the SMS trusted senders: one comma-joined string.
            JsonService.AddParam("EmailPaymentTrustedSenders", MyJoin(CurrCfg.EmailPaymentTrustedSenders.ToArray, ","), True)
            JsonService.AddParam("EmailPaymentKeyWord", CurrCfg.EmailPaymentKeyWord, True)
            JsonService.StartArray("EmailPaymentItems")
            ' Same parallel-list rule as the SMS items. EmailPaymentReplacedChars and
            ' EmailPaymentRemovedChars must reach every index used here, and ids keep the position
            ' in EmailPaymentParams, including gaps for skipped blanks.
            For cntr = 0 To CurrCfg.EmailPaymentParams.Count - 1
                ' When a param is blank, its object is skipped, and the replaced and removed
                ' entries at that index are never read. They can hold anything, but they must
                ' still exist at every index of a non-blank param.
                If CurrCfg.EmailPaymentParams.Item(cntr).Length > 0 Then
                    JsonService.StartObject()
                    JsonService.AddParam("id", cntr)
                    JsonService.AddParam("EmailPaymentParam", CurrCfg.EmailPaymentParams.Item(cntr), True)
                    JsonService.AddParam("EmailPaymentReplacedChar", CurrCfg.EmailPaymentReplacedChars.Item(cntr), True)
                    JsonService.AddParam("EmailPaymentRemovedChar", CurrCfg.EmailPaymentRemovedChars.Item(cntr), True)
                    JsonService.EndObject(1)
                End If
            Next
            JsonService.EndArray()

            ' From here the provider blocks write LinkedTo before the empty Items array, the
            ' reverse of the Sberbank-style order. Payplug also stores Payplug_PayInIframe. The
            ' keys spell Payplug, while the properties spell PayPlug.
            JsonService.AddParam("UsePayplug", CurrCfg.UsePayplug)
            JsonService.AddParam("OnlinePayComm_Payplug", CurrCfg.OnlinePayComm_PayPlug)
            JsonService.AddParam("OnlinePayComm_Payplug2", CurrCfg.OnlinePayComm_PayPlug2)
            JsonService.AddParam("PayplugMinPlat", CurrCfg.PayplugMinPlat)
            JsonService.AddParam("Payplug_PayInIframe", CurrCfg.PayPlug_PayInIframe)
            JsonService.StartArray("PayplugLinkedTo")
            For Each PayPlugKlink In CurrCfg.PayPlug_LinkedGUIDs
                JsonService.writer.WriteValue(PayPlugKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("PayplugItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UsePayplugStdTitle", CurrCfg.UsePayPlugStdTitle)
            JsonService.AddParam("PayplugTitle", CurrCfg.PayPlugTitle, True)
            JsonService.AddParam("UsePayplugIPFilter", CurrCfg.UsePayPlugIPFilter)
            JsonService.StartArray("PayplugAllowedIP")
            For Each xSTR As String In CurrCfg.PayPlugAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The value comes from EnablePayCreditCards but is stored under UseLiqpay. Readers of
            ' the record look for UseLiqpay.
            JsonService.AddParam("UseLiqpay", CurrCfg.EnablePayCreditCards)
            ' The Liqpay keys use Liqpay, while most of their properties use LiqPay. Only
            ' LiqpayMinPlat and LiqpayTitle are read from properties with the same spelling.
            JsonService.AddParam("OnlinePayComm_Liqpay", CurrCfg.OnlinePayComm_LiqPay)
            JsonService.AddParam("OnlinePayComm_Liqpay2", CurrCfg.OnlinePayComm_LiqPay2)
            JsonService.AddParam("LiqpayMinPlat", CurrCfg.LiqpayMinPlat)
            JsonService.StartArray("LiqpayLinkedTo")
            For Each LiqPayKlink In CurrCfg.LiqPay_LinkedGUIDs
                JsonService.writer.WriteValue(LiqPayKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("LiqpayItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UseLiqpayStdTitle", CurrCfg.UseLiqPayStdTitle)
            JsonService.AddParam("LiqpayTitle", CurrCfg.LiqpayTitle, True)
            JsonService.AddParam("UseLiqpayIPFilter", CurrCfg.UseLiqPayIPFilter)
            JsonService.StartArray("LiqpayAllowedIP")
            For Each xSTR As String In CurrCfg.LiqPayAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The value comes from EnablePayWithPayeer but is stored under UsePayeer.
            JsonService.AddParam("UsePayeer", CurrCfg.EnablePayWithPayeer)
            ' Payeer has the same layout as Payplug without the iframe key: two commissions,
            ' minimum, links, empty Items, title pair, filter flag and IPs.
            JsonService.AddParam("OnlinePayComm_Payeer", CurrCfg.OnlinePayComm_Payeer)
            JsonService.AddParam("OnlinePayComm_Payeer2", CurrCfg.OnlinePayComm_Payeer2)
            JsonService.AddParam("PayeerMinPlat", CurrCfg.PayeerMinPlat)
            JsonService.StartArray("PayeerLinkedTo")
            For Each payeerKlink In CurrCfg.Payeer_LinkedGUIDs
                JsonService.writer.WriteValue(payeerKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("PayeerItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UsePayeerStdTitle", CurrCfg.UsePayeerStdTitle)
            JsonService.AddParam("PayeerTitle", CurrCfg.PayeerTitle, True)
            JsonService.AddParam("UsePayeerIPFilter", CurrCfg.UsePayeerIPFilter)
            JsonService.StartArray("PayeerAllowedIP")
            For Each xSTR As String In CurrCfg.PayeerAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' iPayMinPlat is read from iPay_MinPlat. Apart from the missing underscore in the key,
            ' this block repeats the Payeer layout.
            JsonService.AddParam("UseiPay", CurrCfg.UseiPay)
            JsonService.AddParam("OnlinePayComm_iPay", CurrCfg.OnlinePayComm_iPay)
            JsonService.AddParam("OnlinePayComm_iPay2", CurrCfg.OnlinePayComm_iPay2)
            JsonService.AddParam("iPayMinPlat", CurrCfg.iPay_MinPlat)
            JsonService.StartArray("iPayLinkedTo")
            For Each iPayKlink In CurrCfg.iPay_LinkedGUIDs
                JsonService.writer.WriteValue(iPayKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("iPayItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UseiPayStdTitle", CurrCfg.UseiPayStdTitle)
            JsonService.AddParam("iPayTitle", CurrCfg.iPayTitle, True)
            JsonService.AddParam("UseiPayIPFilter", CurrCfg.UseiPayIPFilter)
            JsonService.StartArray("iPayAllowedIP")
            For Each xSTR As String In CurrCfg.iPayAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' This Click block is separate from Click2. It stores links, Items and a title, where
            ' Click2 stores company and service fields. Its OnlinePayComm_Click2 key differs from
            ' Click2's OnlinePayComm_2Click, and the two must not be confused.
            JsonService.AddParam("UseClick", CurrCfg.UseClick)
            JsonService.AddParam("OnlinePayComm_Click", CurrCfg.OnlinePayComm_Click)
            JsonService.AddParam("OnlinePayComm_Click2", CurrCfg.OnlinePayComm_Click2)
            JsonService.AddParam("ClickMinPlat", CurrCfg.Click_MinPlat)
            JsonService.StartArray("ClickLinkedTo")
            For Each ClickKlink In CurrCfg.Click_LinkedGUIDs
                JsonService.writer.WriteValue(ClickKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("ClickItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UseClickStdTitle", CurrCfg.UseClickStdTitle)
            JsonService.AddParam("ClickTitle", CurrCfg.ClickTitle, True)
            JsonService.AddParam("UseClickIPFilter", CurrCfg.UseClickIPFilter)
            JsonService.StartArray("ClickAllowedIP")
            For Each xSTR As String In CurrCfg.ClickAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' PayMe and PayHUB below follow the Payeer layout. PayMeMinPlat is read from
            ' PayMe_MinPlat, while PayHUBMinPlat is read from a property with no underscore.
            JsonService.AddParam("UsePayMe", CurrCfg.UsePayMe)
            JsonService.AddParam("OnlinePayComm_PayMe", CurrCfg.OnlinePayComm_PayMe)
            JsonService.AddParam("OnlinePayComm_PayMe2", CurrCfg.OnlinePayComm_PayMe2)
            JsonService.AddParam("PayMeMinPlat", CurrCfg.PayMe_MinPlat)
            JsonService.StartArray("PayMeLinkedTo")
            For Each PayMeKlink In CurrCfg.PayMe_LinkedGUIDs
                JsonService.writer.WriteValue(PayMeKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("PayMeItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UsePayMeStdTitle", CurrCfg.UsePayMeStdTitle)
            JsonService.AddParam("PayMeTitle", CurrCfg.PayMeTitle, True)
            JsonService.AddParam("UsePayMeIPFilter", CurrCfg.UsePayMeIPFilter)
            JsonService.StartArray("PayMeAllowedIP")
            For Each xSTR As String In CurrCfg.PayMeAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()

            JsonService.AddParam("UsePayHUB", CurrCfg.UsePayHUB)
            JsonService.AddParam("OnlinePayComm_PayHUB", CurrCfg.OnlinePayComm_PayHUB)
            JsonService.AddParam("OnlinePayComm_PayHUB2", CurrCfg.OnlinePayComm_PayHUB2)
            JsonService.AddParam("PayHUBMinPlat", CurrCfg.PayHUBMinPlat)
            JsonService.StartArray("PayHUBLinkedTo")
            For Each PayHUBKlink In CurrCfg.PayHUB_LinkedGUIDs
                JsonService.writer.WriteValue(PayHUBKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("PayHUBItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UsePayHUBStdTitle", CurrCfg.UsePayHUBStdTitle)
            JsonService.AddParam("PayHUBTitle", CurrCfg.PayHUBTitle, True)
            JsonService.AddParam("UsePayHUBIPFilter", CurrCfg.UsePayHUBIPFilter)
            JsonService.StartArray("PayHUBAllowedIP")
            For Each xSTR As String In CurrCfg.PayHUBAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The GosBankSU properties carry an underscore before IPFilter and AllowedIP, while
            ' the keys do not. PayBerry below follows the same pattern.
            JsonService.AddParam("UseGosBankSU", CurrCfg.UseGosBankSU)
            JsonService.AddParam("OnlinePayComm_GosBankSU", CurrCfg.OnlinePayComm_GosBankSU)
            JsonService.AddParam("UseGosBankSUIPFilter", CurrCfg.UseGosBankSU_IPFilter)
            JsonService.StartArray("GosBankSUAllowedIP")
            For Each xSTR As String In CurrCfg.GosBankSU_AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()

            JsonService.AddParam("UsePayBerry", CurrCfg.UsePayBerry)
            JsonService.AddParam("OnlinePayComm_PayBerry", CurrCfg.OnlinePayComm_PayBerry)
            JsonService.AddParam("UsePayBerryIPFilter", CurrCfg.UsePayBerry_IPFilter)
            JsonService.StartArray("PayBerryAllowedIP")
            For Each xSTR As String In CurrCfg.PayBerry_AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Kassa24 and Ckassa after it each write only the four core keys.
            JsonService.AddParam("UseKassa24", CurrCfg.UseKassa24)
            JsonService.AddParam("OnlinePayComm_Kassa24", CurrCfg.OnlinePayComm_Kassa24)
            JsonService.AddParam("UseKassa24IPFilter", CurrCfg.UseKassa24IPFilter)
            JsonService.StartArray("Kassa24AllowedIP")
            For Each xSTR As String In CurrCfg.Kassa24AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            JsonService.AddParam("UseCkassa", CurrCfg.UseCkassa)
            JsonService.AddParam("OnlinePayComm_Ckassa", CurrCfg.OnlinePayComm_Ckassa)
            JsonService.AddParam("UseCkassaIPFilter", CurrCfg.UseCkassaIPFilter)
            JsonService.StartArray("CkassaAllowedIP")
            For Each xSTR As String In CurrCfg.CkassaAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Like EasyPaySU, GlobalMoney stores both a minimum and a maximum, read from
            ' GlobalMoney_MinPlat and GlobalMoney_MaxPlat and written under keys with no
            ' underscore.
            JsonService.AddParam("UseGlobalMoney", CurrCfg.UseGlobalMoney)
            JsonService.AddParam("GlobalMoneyServiceID", CurrCfg.GlobalMoneyServiceID, True)
            JsonService.AddParam("OnlinePayComm_GlobalMoney", CurrCfg.OnlinePayComm_GlobalMoney)
            JsonService.AddParam("GlobalMoneyMinPlat", CurrCfg.GlobalMoney_MinPlat)
            JsonService.AddParam("GlobalMoneyMaxPlat", CurrCfg.GlobalMoney_MaxPlat)
            JsonService.AddParam("UseGlobalMoneyIPFilter", CurrCfg.UseGlobalMoneyIPFilter)
            JsonService.StartArray("GlobalMoneyAllowedIP")
            For Each xSTR As String In CurrCfg.GlobalMoneyAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()

            ' BusinessRU has no commission, filter or IP keys. It stores only its on/off flag, a
            ' logs flag and an empty Items array.
            JsonService.AddParam("UseBusinessRU", CurrCfg.UseBusinessRU)
            JsonService.AddParam("BusinessLogs", CurrCfg.BusinessLogs)
            ' Written empty, like the other Items arrays, though without the compatibility note.
            JsonService.StartArray("BusinessRUItems")
            JsonService.EndArray()


            ' InitPRO stores a flag for sending an SMS after payment, plus the text as a string.
            ' Both flags and the text are written in the same run as its logs flag.
            JsonService.AddParam("UseInitPRO", CurrCfg.UseInitPRO)
            JsonService.AddParam("InitPROLogs", CurrCfg.InitPROLogs)
            JsonService.AddParam("InitPRO_SMSafterPay", CurrCfg.InitPRO_SMSafterPay)
            JsonService.AddParam("InitPRO_SMSafterPayText", CurrCfg.InitPRO_SMSafterPayText, True)
            JsonService.StartArray("InitPROItems")
            JsonService.EndArray()


            ' KITonline stores only its on/off flag, a logs flag and an empty Items array, the
            ' same shape as BusinessRU.
            JsonService.AddParam("UseKITonline", CurrCfg.UseKITonline)
            JsonService.AddParam("KITonlineLogs", CurrCfg.KITonlineLogs)
            JsonService.StartArray("KITonlineItems")
            JsonService.EndArray()


            ' Prodamus writes two commissions and links but no minimum payment key. The blank line
            ' before its Items array does not change the output order.
            JsonService.AddParam("UseProdamus", CurrCfg.UseProdamus)
            JsonService.AddParam("OnlinePayComm_Prodamus", CurrCfg.OnlinePayComm_Prodamus)
            JsonService.AddParam("OnlinePayComm_Prodamus2", CurrCfg.OnlinePayComm_Prodamus2)
            JsonService.StartArray("ProdamusLinkedTo")
            For Each ProdamusKlink In CurrCfg.Prodamus_LinkedGUIDs
                JsonService.writer.WriteValue(ProdamusKlink.ToString)
            Next
            JsonService.EndArray()

            JsonService.StartArray("ProdamusItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UseProdamusStdTitle", CurrCfg.UseProdamusStdTitle)
            JsonService.AddParam("ProdamusTitle", CurrCfg.ProdamusTitle, True)
            JsonService.AddParam("UseProdamusIPFilter", CurrCfg.UseProdamusIPFilter)
            JsonService.StartArray("ProdamusAllowedIP")
            For Each xSTR As String In CurrCfg.ProdamusAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()

            ' VivaWallet follows the Payeer layout, including a minimum read from
            ' VivaWalletMinPlat.
            JsonService.AddParam("UseVivaWallet", CurrCfg.UseVivaWallet)
            JsonService.AddParam("OnlinePayComm_VivaWallet", CurrCfg.OnlinePayComm_VivaWallet)
            JsonService.AddParam("OnlinePayComm_VivaWallet2", CurrCfg.OnlinePayComm_VivaWallet2)
            JsonService.AddParam("VivaWalletMinPlat", CurrCfg.VivaWalletMinPlat)
            JsonService.StartArray("VivaWalletLinkedTo")
            For Each VivaWalletKlink In CurrCfg.VivaWallet_LinkedGUIDs
                JsonService.writer.WriteValue(VivaWalletKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("VivaWalletItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UseVivaWalletStdTitle", CurrCfg.UseVivaWalletStdTitle)
            JsonService.AddParam("VivaWalletTitle", CurrCfg.VivaWalletTitle, True)
            JsonService.AddParam("UseVivaWalletIPFilter", CurrCfg.UseVivaWalletIPFilter)
            JsonService.StartArray("VivaWalletAllowedIP")
            For Each xSTR As String In CurrCfg.VivaWalletAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' Sistema writes only the four core keys.
            JsonService.AddParam("UseSistema", CurrCfg.UseSistema)
            JsonService.AddParam("OnlinePayComm_Sistema", CurrCfg.OnlinePayComm_Sistema)
            JsonService.AddParam("UseSistemaIPFilter", CurrCfg.UseSistemaIPFilter)
            JsonService.StartArray("SistemaAllowedIP")
            For Each xSTR As String In CurrCfg.SistemaAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()


            ' The keys spell EasypayAM for the flag, commission, filter and IP list, but EasyPayAM
            ' for the token and language strings. The casing differs within the block and must be
            ' kept as written.
            JsonService.AddParam("UseEasypayAM", CurrCfg.UseEasypayAM)
            JsonService.AddParam("OnlinePayComm_EasypayAM", CurrCfg.OnlinePayComm_EasypayAM)
            JsonService.AddParam("EasyPayAM_Token", CurrCfg.EasyPayAM_Token, True)
            JsonService.AddParam("EasyPayAM_Language", CurrCfg.EasyPayAM_Language, True)
            JsonService.AddParam("UseEasypayAMIPFilter", CurrCfg.UseEasyPayAMIPFilter)
            JsonService.StartArray("EasypayAMAllowedIP")
            For Each xSTR As String In CurrCfg.EasyPayAMAllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            JsonService.EndArray()

            ' Modulbank repeats the Ya layout: two commissions, a provider commission, minimum,
            ' links, empty Items, title pair, filter flag and IPs.
            JsonService.AddParam("UseModulbank", CurrCfg.UseModulbank)
            JsonService.AddParam("OnlinePayComm_Modulbank", CurrCfg.OnlinePayComm_Modulbank)
            JsonService.AddParam("OnlinePayComm_Modulbank2", CurrCfg.OnlinePayComm_Modulbank2)
            JsonService.AddParam("Modulbank_ProviderComission", CurrCfg.Modulbank_ProviderComission)
            JsonService.AddParam("ModulbankMinPlat", CurrCfg.Modulbank_MinPlat)
            JsonService.StartArray("ModulbankLinkedTo")
            For Each ModulbankKlink In CurrCfg.Modulbank_LinkedGUIDs
                JsonService.writer.WriteValue(ModulbankKlink.ToString)
            Next
            JsonService.EndArray()
            JsonService.StartArray("ModulbankItems") 'должен быть пустым - для совместимости
            JsonService.EndArray()
            JsonService.AddParam("UseModulbankStdTitle", CurrCfg.UseModulbankStdTitle)
            JsonService.AddParam("ModulbankTitle", CurrCfg.ModulbankTitle, True)
            JsonService.AddParam("UseModulbankIPFilter", CurrCfg.UseModulbankIPFilter)
            JsonService.StartArray("ModulbankAllowedIP")
            For Each xSTR As String In CurrCfg.Modulbank_AllowedIP
                If xSTR.Length > 0 Then
                    JsonService.writer.WriteValue(xSTR.ToString)
                End If
            Next
            ' This closes the last array in the record. No more keys are added after it, and the
            ' next steps change shared state before the top-level object is closed.
            JsonService.EndArray()

            ' The update flag is raised only when SVCc is set. Otherwise it is left as it was.
            If Not IsNothing(SVCc) Then NeedToUpdate_PaymentParams = True
            ' The flag is cleared before the reload call. Moving it after ReadPaymentParams would
            ' leave it False once the reload has run.
            MyParams.PaymentParamsInitialized = False
            ' This runs before the statement for the new record is even queued, so at this point
            ' the system_objects row still holds the previous data. The reload and group refresh
            ' happen even if the queued statement later fails to execute.
            ReadPaymentParams(Nothing, False)
            ' This runs after ReadPaymentParams. If it throws, the Catch takes over after the
            ' reload has already run and the flags have changed, and the new statement is never
            ' appended.
            UpdGroupsInDB2()

            ' Clears only the local variable. MyParams itself is not touched.
            CurrCfg = Nothing
            ' Closes the top-level object. Every field must be written before this, and the text
            ' must be read only after it, or the JSON is incomplete.
            JsonService.EndObject(1)
            ' The closed JSON text is read once into Redaddd. The writer is not used again, and
            ' Redaddd is used only to build the statement below.
            Dim Redaddd As String = JsonService.RedadToEnd

            ' Backslashes are doubled before quotes are escaped, and the order matters. Starting
            ' from O'Neil, escaping the quote gives O\'Neil. Doubling backslashes afterwards would
            ' turn that into O\\'Neil, where the quote ends the SQL literal. In the order used
            ' here, a\b becomes a\\b and O'Neil becomes O\'Neil. On a new row, object_type is set
            ' to 107. On an existing row, only object_name, object_data and quick_info are
            ' updated, so id and object_type keep their stored values and quick_info is always
            ' reset to empty.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) " &
            "VALUES (777777710700, 'conf_online_payments',107,'" & Redaddd.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE " &
            " `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ' The error is logged, not rethrown. The caller gets no indication and must not assume
            ' SQL_A gained a statement.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
