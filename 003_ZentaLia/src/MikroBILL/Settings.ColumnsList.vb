' Fills settings state: it parses a JSON start-parameter string into a shared dictionary, produces
' random Base64 keys, and builds the default Columns, MoneyColumns and TicketColumns lists. Each
' method catches its own exceptions, passes them to Core_Base.ErrorToLog and carries on. Callers
' therefore get a result, an empty string or partly built state, never a thrown error.
' CreateColumnsList builds Columns first and then derives the other two lists from it by position.
' Those lists therefore depend on the order and count of the entries added above the loop.
Namespace ZentaLia
Partial Class Settings

    ''' <summary>
    ''' Parses StartParams as a JSON object and publishes it through the shared
    ''' Core_Base.SILENT_INSTALL_DICT, where other code reads it. Nothing is returned, so the shared
    ''' field is the only outcome.
    ''' </summary>
    Private Sub InitInstallParams(StartParams As String)
        Try
            ' Keys and values are typed as Object, so Json.NET keeps nested objects and arrays as
            ' its own token types rather than converting them to specific .NET types.
            Dim mydict As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(StartParams)
            ' The assignment runs only after a successful parse, so malformed JSON leaves any
            ' earlier dictionary in place instead of clearing it.
            Core_Base.SILENT_INSTALL_DICT = mydict
        Catch ex As Exception
            ' The failure is only logged, so the caller can't tell whether the dictionary was
            ' replaced.
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 16 random bytes from the platform's cryptographic generator as Base64 text, or an
    ''' empty string if anything throws.
    ''' </summary>
    Friend Function GetRandomKey() As String
        Try
            ' VB array bounds are inclusive, so (15) gives 16 elements, indices 0 to 15.
            Dim bytes(15) As Byte
            ' Using disposes the generator right after the single fill.
            Using rng As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
                rng.GetBytes(bytes)
            End Using
            ' The 16 bytes encode to 24 Base64 characters. Five full 3-byte groups make 20
            ' characters, and the one leftover byte makes 4 more ending in "==".
            Return System.Convert.ToBase64String(bytes)
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
        ' Reached only after an exception has been logged, so callers that need a key should check
        ' for this empty result.
        Return ""
    End Function

    ''' <summary>
    ''' Appends the default columns to this settings' Columns, MoneyColumns and TicketColumns (the
    ''' lists must exist, as CreateLists makes them) without clearing them, so a second call
    ''' adds every entry again. An exception partway through is only logged and leaves the lists
    ''' partly filled.
    ''' </summary>
    Friend Sub CreateColumnsList()
        Try
            ' Each entry gives a name string, two integers, header text, a Boolean and a final
            ' integer. Most headers come from the Core_Base.Strings table by index, so changing a
            ' table entry renames the column without touching this code.
            Columns.Add(New ColumnInfo("Client", 0, 60, Core_Base.Strings(516), True, 0)) 'Клиент
            Columns.Add(New ColumnInfo("Tarif", 1, 60, Core_Base.Strings(707), True, 1)) 'Тариф
            Columns.Add(New ColumnInfo("PrevTarif", 26, 90, Core_Base.Strings(785), False, 2)) 'Предыдущий тариф
            Columns.Add(New ColumnInfo("Group", 1, 60, Core_Base.Strings(715), False, 3)) 'Группа
            ' Here, and for MikroTik and the service ID columns further down, the header is a
            ' literal rather than a table lookup, so it stays the same whatever the Strings table
            ' holds.
            Columns.Add(New ColumnInfo("Ballance", 2, 90, "Баланс", True, 4)) 'Баланс
            Columns.Add(New ColumnInfo("Data1", 3, 60, (Core_Base.Strings(517) + " 1"), False, 5)) 'Данные 1
            Columns.Add(New ColumnInfo("Data2", 4, 60, (Core_Base.Strings(517) + " 2"), True, 6)) 'Данные 2
            Columns.Add(New ColumnInfo("LoginText", 5, 60, Core_Base.Strings(310), True, 7)) 'Логин
            Columns.Add(New ColumnInfo("PassText", 6, 60, Core_Base.Strings(311), False, 8)) 'Пароль
            Columns.Add(New ColumnInfo("TrafficText", 7, 60, Core_Base.Strings(477), True, 9)) 'Трафик
            Columns.Add(New ColumnInfo("IPtext", 8, 70, Core_Base.Strings(710), True, 10)) 'IP
            Columns.Add(New ColumnInfo("IP_PPPtext", 8, 70, Core_Base.Strings(786), True, 11)) 'IP_PPP
            ' The final argument here, and the second argument of SpdLimText and TelText below, is
            ' read from API_Engine_Version when this method runs rather than written as a literal,
            ' so those entries change with that member's value.
            Columns.Add(New ColumnInfo("MACtext", 9, 60, Core_Base.Strings(711), False, API_Engine_Version)) 'MAC
            Columns.Add(New ColumnInfo("SpeedText", 10, 70, Core_Base.Strings(787), True, 13)) 'Скорость
            Columns.Add(New ColumnInfo("DaysText", 11, 60, Core_Base.Strings(788), False, 14)) 'Осталось дней
            Columns.Add(New ColumnInfo("SpdLimText", API_Engine_Version, 70, Core_Base.Strings(789), True, 15)) 'Предел спид
            Columns.Add(New ColumnInfo("TelText", API_Engine_Version, 60, Core_Base.Strings(790), False, 16)) 'Телефон
            Columns.Add(New ColumnInfo("FIO", 14, 60, Core_Base.Strings(709), False, 17)) 'ФИО
            Columns.Add(New ColumnInfo("LastActivity", 15, 60, Core_Base.Strings(791), False, 18)) 'Последняя активность
            Columns.Add(New ColumnInfo("LastCashAdd", 16, 70, Core_Base.Strings(792), False, 19)) 'Дата последнего пополнения
            Columns.Add(New ColumnInfo("OffDate", 17, 60, Core_Base.Strings(793), False, 20)) 'Дата отключения
            Columns.Add(New ColumnInfo("Contract", 18, 60, Core_Base.Strings(794), False, 21)) 'Договор
            Columns.Add(New ColumnInfo("Address", 19, 60, Core_Base.Strings(795), False, 22)) 'Адрес
            ' Final integers don't follow list position: Address2 sits at position 23 but carries
            ' 48, and Comments4, IPComment and others are also out of step. List index and that
            ' integer therefore can't stand in for one another.
            Columns.Add(New ColumnInfo("Address2", 19, 60, (Core_Base.Strings(795) + " 2"), False, 48)) 'Адрес 2
            Columns.Add(New ColumnInfo("Comments", 20, 120, (Core_Base.Strings(796) + " 1"), False, 23)) 'Комментарии 1
            Columns.Add(New ColumnInfo("Comments2", 20, 120, (Core_Base.Strings(796) + " 2"), False, 24)) 'Комментарии 2
            Columns.Add(New ColumnInfo("Comments3", 20, 120, (Core_Base.Strings(796) + " 3"), False, 25)) 'Комментарии 3
            Columns.Add(New ColumnInfo("Comments4", 20, 120, (Core_Base.Strings(796) + " 4"), False, 47)) 'Комментарии 4
            Columns.Add(New ColumnInfo("IPComment", 20, 80, Core_Base.Strings(1064), False, 42)) 'IP комментарий
            Columns.Add(New ColumnInfo("MtikNo", 21, 75, "MikroTik", False, 26)) 'MikroTik
            Columns.Add(New ColumnInfo("email", 22, 120, Core_Base.Strings(797), False, 27)) 'E-mail
            Columns.Add(New ColumnInfo("NextTarif", 23, 90, Core_Base.Strings(798), False, 28)) 'Следующий тариф
            Columns.Add(New ColumnInfo("NextTarifChangeDate", 24, 70, Core_Base.Strings(799), False, 29)) 'Дата смены на след. период
            Columns.Add(New ColumnInfo("CreationDate", 25, 95, Core_Base.Strings(800), False, 30)) 'Дата создания
            Columns.Add(New ColumnInfo("ArchivedDate", 26, 95, Core_Base.Strings(801), False, 31)) 'Дата архивации
            Columns.Add(New ColumnInfo("ActivityOnTik", 27, 95, Core_Base.Strings(802), False, 32)) 'Устройство
            Columns.Add(New ColumnInfo("MonthTrafficStart", 28, 135, Core_Base.Strings(803), False, 33)) 'Начало учета трафика за период
            Columns.Add(New ColumnInfo("PersonalCredit", 29, 60, Core_Base.Strings(804), False, 34)) 'Кредит клиента
            Columns.Add(New ColumnInfo("PersonalFee", 30, 60, Core_Base.Strings(805), False, 35)) 'Абон. плата
            Columns.Add(New ColumnInfo("AbonPlatTime", 31, 60, Core_Base.Strings(806), False, 36)) 'Абон. плата за мин.
            Columns.Add(New ColumnInfo("Interface", 32, 60, Core_Base.Strings(918), False, 37)) 'Интерфейс или VLAN
            Columns.Add(New ColumnInfo("StopedTime", 33, 60, Core_Base.Strings(951), False, 38)) 'Остановлен на
            Columns.Add(New ColumnInfo("HostName", 34, 60, Core_Base.Strings(993), False, 39)) 'Имя хоста
            Columns.Add(New ColumnInfo("ConnectionType", 35, 60, Core_Base.Strings(1000), False, 40)) 'Тип подключения
            Columns.Add(New ColumnInfo("PersonalCredit2", 36, 60, Core_Base.Strings(1005), False, 41)) 'Кредит клиента 2
            Columns.Add(New ColumnInfo("InterfOnBallance", 37, 95, Core_Base.Strings(1069), False, 43)) 'Интерфейс на балансе
            Columns.Add(New ColumnInfo("Services", 38, 95, Core_Base.Strings(1079), False, 44)) 'Услуги
            Columns.Add(New ColumnInfo("TurboEnd", 39, 95, Core_Base.Strings(1097), False, 45)) 'Конец Турбо режима
            Columns.Add(New ColumnInfo("DelayedPayEnd", 40, 95, Core_Base.Strings(1098), False, 46)) 'Конец обещ. платежа
            Columns.Add(New ColumnInfo("PPPUptime", 41, 95, Core_Base.Strings(1126), False, 49)) 'PPP Uptime
            Columns.Add(New ColumnInfo("PersMsg", 42, 95, Core_Base.Strings(1127), False, 50)) 'Сообщение на Web
            Columns.Add(New ColumnInfo("PersMsg2", 43, 95, (Core_Base.Strings(1127) + " 2"), False, 51)) 'Сообщение на Web
            Columns.Add(New ColumnInfo("Svc&pay", 44, 150, Core_Base.Strings(1132), False, 52)) 'Усл. и плат.
            Columns.Add(New ColumnInfo("NextFeeDate", 44, 80, Core_Base.Strings(1140), False, 53)) 'След. дата абон. платы
            Columns.Add(New ColumnInfo("Status", 45, 80, Core_Base.Strings(1168), False, 54)) 'Статус
            Columns.Add(New ColumnInfo("ClientN", 45, 80, Core_Base.Strings(1204), False, 55)) 'Клиент № 61
            ' TariffN and GroupN pass a seventh argument, True, which selects a different
            ' ColumnInfo constructor from every other entry.
            Columns.Add(New ColumnInfo("TariffN", 45, 80, Core_Base.Strings(1205), False, 56, True)) 'Тариф № 62
            Columns.Add(New ColumnInfo("GroupN", 45, 80, Core_Base.Strings(1206), False, 57, True)) 'Группа № 63
            Columns.Add(New ColumnInfo("PayD", 45, 80, Core_Base.Strings(1209), False, 58)) 'Стоимость
            Columns.Add(New ColumnInfo("ICQ", 45, 80, "ICQ", False, 59))
            Columns.Add(New ColumnInfo("Skype", 45, 80, "Skype", False, 60))
            ' Names are not checked for uniqueness: "email" above and "Email" here differ only in
            ' case. Several entries also share the same second integer, such as 45 for Status
            ' through Passport.
            Columns.Add(New ColumnInfo("Email", 45, 80, "Email", False, 61))
            Columns.Add(New ColumnInfo("Passport", 45, 80, Core_Base.Strings(1215), False, 62))
            Columns.Add(New ColumnInfo("Online", 54, 80, Core_Base.Strings(1398), False, 63)) 'Online
            Columns.Add(New ColumnInfo("WEBAuth", 55, 80, Core_Base.Strings(1411), False, 64)) 'WEBAuth
            Columns.Add(New ColumnInfo("TrafBonus", 56, 80, Core_Base.Strings(1417), False, 65)) 'TrafBonus
            Columns.Add(New ColumnInfo("BlockReason", 57, 80, Core_Base.Strings(1432), True, 66)) 'BlockReason Причина блокировки
            Columns.Add(New ColumnInfo("Rpay", 57, 80, Core_Base.Strings(1451), True, 67)) 'MoneyColumns Стоимость месяца
            Columns.Add(New ColumnInfo("NextPayDate", 58, 80, Core_Base.Strings(1457), False, 68)) 'NextPayDate
            Columns.Add(New ColumnInfo("SmotreshkaID", 59, 80, "SmotreshkaID", False, 69)) 'Сторешка
            Columns.Add(New ColumnInfo("TV24H", 60, 80, "h24 ID", False, 70))
            Columns.Add(New ColumnInfo("Omega", 61, 80, "Omega ID", False, 71))
            Columns.Add(New ColumnInfo("TrinitY", 62, 80, "TrinitY ID", False, 72))
            Columns.Add(New ColumnInfo("Director", 63, 80, Core_Base.Strings(1488), False, 73)) 'Директор
            Columns.Add(New ColumnInfo("OrgID", 64, 80, Core_Base.Strings(1489), False, 74)) 'ОГРН или ОГРНИП
            Columns.Add(New ColumnInfo("LegalAdr", 65, 80, Core_Base.Strings(1490), False, 75)) 'юр. Адрес
            Columns.Add(New ColumnInfo("Bank", 66, 80, Core_Base.Strings(1491), False, 76)) 'Банк
            Columns.Add(New ColumnInfo("RS", 67, 80, Core_Base.Strings(1492), False, 77)) 'Р. сч.
            Columns.Add(New ColumnInfo("INN", 68, 80, Core_Base.Strings(1493), False, 78)) 'ИНН
            Columns.Add(New ColumnInfo("BIK", 69, 80, Core_Base.Strings(1494), False, 79)) 'БИК
            Columns.Add(New ColumnInfo("PassVid", 70, 80, Core_Base.Strings(1498), False, 80)) 'PassVid
            Columns.Add(New ColumnInfo("PassDate", 71, 80, Core_Base.Strings(1499), False, 81)) 'PassDate
            Columns.Add(New ColumnInfo("PassMesto", 72, 80, Core_Base.Strings(1500), False, 82)) 'PassMesto
            Columns.Add(New ColumnInfo("PassSer", 73, 80, Core_Base.Strings(1501), False, 83)) 'PassSer
            Columns.Add(New ColumnInfo("PassNo", 74, 80, Core_Base.Strings(1502), False, 84)) 'PassNo
            Columns.Add(New ColumnInfo("Birth", 75, 80, Core_Base.Strings(1504), False, 85)) 'Birth
            Columns.Add(New ColumnInfo("BornIn", 76, 80, Core_Base.Strings(1505), False, 86)) 'Место рождения
            Columns.Add(New ColumnInfo("ProstoID", 77, 80, "Prosto.TV ID", False, 87)) 'Prosto.TV'
            Columns.Add(New ColumnInfo("MegogoID", 77, 80, "Megogo.TV ID", False, 88)) 'Megogo.TV'
            Columns.Add(New ColumnInfo("OP_Reason", 76, 80, Core_Base.Strings(1624), False, 89)) 'Причина открытия/отключения
            Columns.Add(New ColumnInfo("ShortGUID", 76, 80, Core_Base.Strings(1635), False, 90)) 'Short GUID
            Columns.Add(New ColumnInfo("IPTVPORTAL", 60, 80, "IPTVPORTAL ID", False, 91))
            ' Starting at 1 leaves out Columns(0), "Client", so each derived list is one shorter
            ' than Columns and its item n-1 matches Columns(n). With the 92 entries above, 91 are
            ' copied into each list.
            For n As Integer = 1 To Columns.Count - 1
                MoneyColumns.Add(Columns(n).Clone)
                ' Index n-1 points to the item just added only if MoneyColumns was empty before
                ' the loop. Otherwise a different, older item is hidden. The same holds for
                ' TicketColumns two lines below.
                MoneyColumns(n - 1).ShowColumn = False
                TicketColumns.Add(Columns(n).Clone)
                TicketColumns(n - 1).ShowColumn = False
            Next
            ' Index 14 of the derived lists corresponds to Columns(15), SpdLimText, so that entry
            ' is dropped from both lists, leaving 90 each. Adding or removing any of the first 16
            ' Columns entries shifts which column this removes.
            MoneyColumns.RemoveAt(14)
            TicketColumns.RemoveAt(14)
        Catch ex As Exception
            ' The exception is only logged, so whatever was added before the throw stays in the
            ' lists.
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
