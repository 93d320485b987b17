' Applies a settings payload to the shared MyParams object by splitting a single "||"-delimited
' string into positional fields and copying each field to a fixed property. Field position is the
' whole contract: index N always feeds the same property, so writer and reader must agree on the
' order. Most fields are copied on every call. Blocks guarded by the module-level FirstInit flag
' are copied only on the first successful pass, which the sub then clears. Fields from index 157
' up are each checked against the array length, so shorter payloads still load and leave the
' properties they lack unchanged.
Partial Module ServiceConnector_Core
    ''' <summary>
    ''' MyCommand(1) carries the whole payload, and SBG is not read here. Any exception is caught
    ''' and logged, so the caller is never told that parsing stopped part-way. Properties assigned
    ''' before the failure keep their new values, and the rest keep their old ones.
    ''' </summary>
    Friend Sub Service_SET_PARAMS2(ByVal SBG As ServiceConnector, ByVal MyCommand() As String)
        Try
            ' A payload of 10 characters or fewer is ignored entirely. A Nothing value or a
            ' MyCommand with fewer than two elements throws here and lands in the Catch, while
            ' FirstInit is still cleared below.
            If MyCommand(1).Length > 10 Then
                With MyParams
                    ' VB Split keeps empty fields, so "a||b||||c" yields four elements with an
                    ' empty third one, and positions stay aligned even when a value is blank.
                    Dim args() As String = Split(MyCommand(1), "||")
                    ' The two server/port pairs are applied before any length check, so a
                    ' four-field payload updates only these. Non-String targets are converted
                    ' implicitly at runtime, and a value that cannot convert throws and ends
                    ' parsing through the Catch.
                    .MySQLSrv = args(0)
                    .MySQL_Port = args(1)
                    .MySQLSrv_NetFlow = args(2)
                    .MySQL_Port_NetFlow = args(3)
                    ' Exit Sub leaves the method before the second Try, so a payload this short
                    ' does not clear FirstInit, and the next call still applies the
                    ' first-init-only fields.
                    If args.Length < 5 Then Exit Sub

                    .PaySite = args(37).Replace("http://http://", "http://").Replace("https://https://", "https://")
                    .NameFilter = args(4)
                    .LoginFilter = args(5)
                    .TarifFilter = args(6)
                    .GroupFilter = args(7)
                    .ContractFilter = args(8)
                    .IPFilter = args(9)
                    .MACFilter = args(10)
                    .FIOFilter = args(11)
                    .TelFilter = args(12)
                    .AddressFilter = args(13)
                    .MailFilter = args(14)
                    .CommentsFilter = args(15)
                    .ToArchiveAfter = args(16)
                    .AutoGetOutFromArchive = args(17)
                    .ToArchiveIfNegativeBallance = args(18)
                    .SMS_To_Master_FIO = args(19)
                    .SMS_To_Master_Contract = args(20)
                    .SMS_To_Master_Address = args(21)
                    .SMS_To_Master_Address2 = args(22)
                    .SMS_To_Master_HomeTel = args(23)
                    .SMS_To_Master_MobTel = args(24)
                    .SMS_To_Master_Email = args(25)
                    .DefComment = args(26)
                    .UsersListProperties.HideReserved = args(27)
                    .UsersListProperties.ShowArchived = args(28)
                    .UsersListProperties.ShowUnactived = args(29)
                    .UsersListProperties.ShowStoped = args(30)
                    .UsersListProperties.ShowUnautorized = args(31)
                    .UsersListProperties.ShowWhoInDelayedPay = args(32)
                    .UsersListProperties.ShowWhoIsTurbo = args(33)
                    .UsersListProperties.UsersListStyle = args(34)

                    ' Everything in this block is taken only from the first payload after
                    ' start-up. Later payloads skip these positions, so sort state, window size
                    ' and column layouts changed locally are not overwritten by a later settings
                    ' push.
                    If FirstInit Then
                        .ColSort = args(35)
                        .DirectionSort = args(36)
                        .ShownedPersonalInfo = args(38)
                        .LastPrintReceipt = args(39)
                        .TrafSortColumn = args(40)
                        .TrafSortDirection = args(41)
                        .ShowDayTraffic = args(42)
                        .ShowMonthTraffic = args(43)
                        .ShowAllTraffic = args(44)
                        .ShowOutTraffic = args(45)
                        .MainWindowSize.Width = args(46)
                        .MainWindowSize.Height = args(47)
                        ' Nested column layouts arrive with "**" in place of "||", because "||" is
                        ' already the outer field separator. For example "w1**w2" is restored to
                        ' "w1||w2" before being stored.
                        .MoneyColumnsParams = args(48).Replace("**", "||")
                        .DayPriority = args(49)
                    End If

                    ' From here the fields are again applied on every call.
                    .LastGRP_Window = args(50)
                    .SpeedInCap = args(51)
                    .UseAutoBlock = args(52)
                    .AutoBlockAfter = args(53)
                    .ColumnsToExport = args(54)
                    .BallanceImportType = args(55)
                    .GenIPifSelectInGroup = args(56)
                    .HidePasswords = args(57)
                    .ShowTicketsAlert = args(58)
                    .MoneyBillingSizeW = args(59)
                    .MoneyBillingSizeH = args(60)
                    .TrafficBillingSizeW = args(61)
                    .TrafficBillingSizeH = args(62)
                    .TicketSizeW = args(63)
                    .TicketSizeH = args(64)

                    ' Ticket column layout follows the same "**" to "||" restoration, and only on
                    ' first init.
                    If FirstInit Then .TicketColumnsParams = args(65).Replace("**", "||")

                    ' These four date-range bounds are converted by DateFromUNIXtime on every
                    ' call, so a non-convertible value here stops the remaining fields from
                    ' loading.
                    .MoneyStatDefDataRange1_1 = DateFromUNIXtime(args(66))
                    .MoneyStatDefDataRange1_2 = DateFromUNIXtime(args(67))
                    .MoneyStatDefDataRange2_1 = DateFromUNIXtime(args(68))
                    .MoneyStatDefDataRange2_2 = DateFromUNIXtime(args(69))
                    .SMS_Send_Interval = args(70)
                    .ImportDataSerarationChar = args(71)
                    .ExportDataSerarationChar = args(72)
                    ' The filter list is rebuilt from scratch each time. If the loop below adds
                    ' nothing, the list stays empty rather than keeping the previous entries.
                    .FilterConfigArr.Clear()
                    ' Entries are separated by "**" and each entry's parts by "*". For example
                    ' "3*abc**x*y**7" gives "3*abc", "x*y" and "7". Only "3*abc" is added, because
                    ' "x" is not numeric and "7" has a single part. Parts beyond the second are
                    ' dropped.
                    Dim FCs() As String = Split(args(73), "**")
                    For Each arg As String In FCs
                        Dim fcitem() As String = Split(arg, "*")
                        If fcitem.Length > 1 Then
                            If IsNumeric(fcitem(0)) Then .FilterConfigArr.Add(New Settings.FilterConfInfo(fcitem(0), fcitem(1)))
                        End If
                    Next
                    ' The ticket statistics ranges, unlike the money ranges above, are taken only
                    ' on first init.
                    If FirstInit Then
                        .TicketsStatDefDataRange1_1 = DateFromUNIXtime(args(74))
                        .TicketsStatDefDataRange1_2 = DateFromUNIXtime(args(75))
                        .TicketsStatDefDataRange2_1 = DateFromUNIXtime(args(76))
                        .TicketsStatDefDataRange2_2 = DateFromUNIXtime(args(77))
                    End If
                    .InformAboutBGfiles = args(78)

                    ' The ping size is accepted only within 28..65535, and anything else keeps the
                    ' previous value. For example "1500" is stored and "20" is ignored. A numeric
                    ' string too large for Integer makes CInt throw, which ends parsing through
                    ' the Catch.
                    If IsNumeric(args(79)) Then
                        If CInt(args(79)) >= 28 And CInt(args(79)) <= 65535 Then .PingPacketSize = args(79)
                    End If

                    .NewClientsOnTXTImport = args(80)
                    .FastTrafPeriod = args(81)
                    ' LastCheckUpdates uses DateFromBinary, not the UNIX-time helper used for the
                    ' range fields.
                    .LastCheckUpdates = DateFromBinary(args(82))

                    ' The group list traffic flags are refreshed on every call, whereas the
                    ' matching flags for the LAN list below are set only on first init.
                    .GroupLinstTrafficParams.ShowDayTraffic = args(83)
                    .GroupLinstTrafficParams.ShowMonthTraffic = args(84)
                    .GroupLinstTrafficParams.ShowAllTraffic = args(85)
                    .GroupLinstTrafficParams.ShowOutTraffic = args(86)
                    .ColumnsToImport = args(87)
                    .PrevTrafficTabView = args(88)

                    If FirstInit Then
                        .ShowDayBonusTraffic = args(89)
                        .ShowMonthBonusTraffic = args(90)
                        .ShowOutBonusTraffic = args(91)
                        .TrafBonusSortColumn = args(92)
                        .TrafBonusSortDirection = args(93)
                        .NoFilterNetFlowResult = args(94)
                        .DNSResolve = args(95)
                        .MultiSearchFilter = args(96)
                        ' These log date bounds are read with DateFromBinary and set only on first
                        ' init.
                        .ConnectionLogDate1 = DateFromBinary(args(97))
                        .ConnectionLogDate2 = DateFromBinary(args(98))
                        .CashiersAuthLogDate1 = DateFromBinary(args(99))
                        .CashiersAuthLogDate2 = DateFromBinary(args(100))
                        .GRP_Form_Widht = args(101)
                        .GRP_Form_Height = args(102)
                        .UseExpertSpeedMode = args(103)
                        .AutoSMSToMaster = args(104)
                        .AutoEmailToMaster = args(105)
                        .FasttrackAlertShown = args(106)
                        .TicketBaseColumnsParams = args(107).Replace("**", "||")
                        .MoneyBaseColumnsParams = args(108).Replace("**", "||")
                        .DayToMoneyPriority = args(109)
                        .LegalFilter = args(110)
                        .CustomFieldsFilter = args(111)
                        .ShortAddress = args(112)
                        .SkladMainFullSize = args(113)
                        .SkladMainWidth = args(114)
                        .SkladMainHeight = args(115)
                        .NoShowFastTrackAlert = args(116)
                        .StockFilterType = args(117)
                        .SpeedInKB = args(118)

                        ' The traffic display list is cleared and rebuilt only on first init, so
                        ' later payloads leave the list from the first pass in place.
                        .ShowTrafficParams.Clear()
                        ' Records are separated by a backslash and fields by "*". A record needs
                        ' at least seven fields, and shorter ones are skipped silently.
                        Dim TPNs() As String = args(119).Split("\")
                        For Each arg As String In TPNs
                            Dim TraffParam() As String = arg.Split("*")
                            If TraffParam.Length > 6 Then
                                ' The field order in a record differs from the constructor's
                                ' argument order: 0 number, 1 view code, 2 instant-traffic flag, 3
                                ' show, 4 tariff view, 5 reports, 6 group stats. So
                                ' "5*2*True*False*True*True*False" gives number 5, code 2, instant
                                ' True, show False.
                                Dim Number As Long = TraffParam(0)
                                Dim Show As Boolean = TraffParam(3)
                                Dim TariffView As Boolean = TraffParam(4)
                                Dim ShowInstantTraff As Boolean = TraffParam(2)
                                Dim TraffViewCode As Integer = TraffParam(1)
                                Dim ShowInReports As Boolean = TraffParam(5)
                                Dim ShowInGroupStat As Boolean = TraffParam(6)
                                Dim TraffParamItem As Settings.ShowTrafficInfo = New Settings.ShowTrafficInfo(Number, Show, TariffView, ShowInstantTraff, TraffViewCode, ShowInReports, ShowInGroupStat)
                                If Not IsNothing(TraffParamItem) Then MyParams.ShowTrafficParams.Add(TraffParamItem)
                            End If
                        Next

                        .LansLinstTrafficParams.ShowDayTraffic = args(120)
                        .LansLinstTrafficParams.ShowMonthTraffic = args(121)
                        .LansLinstTrafficParams.ShowAllTraffic = args(122)
                        .LansLinstTrafficParams.ShowOutTraffic = args(123)
                        .TicketAddressSize = args(124)
                        .ShowToolTip = args(125)
                        .IPmashWidht = args(126)
                        .IPmashHeight = args(127)
                        .ExportTextEncoding = args(128)
                        .ImportTextEncoding = args(129)
                        .ExportDocumentType = args(130)
                        .ImportDocumentType = args(131)
                        .TrafficInMB = args(132)
                        .NoUpdatesAlert = args(133)
                        .UseActionHUB = args(134)
                        .DefComments.Clear()
                        ' Default comments are joined with "~~". Blank or whitespace-only entries
                        ' are dropped, so "a~~~~ ~~b" yields just "a" and "b".
                        Dim DefComments() As String = Split(args(135), "~~")
                        For Each comm As String In DefComments
                            If comm.Trim.Length > 0 Then .DefComments.Add(comm)
                        Next
                        ' When nothing usable remains, the list gets the single entry
                        ' Core.Strings(320), so after first init it is never empty.
                        If .DefComments.Count = 0 Then .DefComments.Add(Core.Strings(320))
                    End If

                    ' Back to fields applied on every call. Positions 136 through 156 are still
                    ' read without a length check.
                    .SMS_To_Master_TicketN = args(136)
                    .StockFiledWidthAddUsers = args(137)
                    .StockFiledWidthPrihod = args(138)
                    .StockFiledWidthStockType = args(139)
                    .SkladMainListData = args(140)
                    .KLADR_Question = args(141)
                    .GroupsSortEnabled = args(142)
                    .TariffsSortEnabled = args(143)
                    .ServicesSortEnabled = args(144)
                    .GroupsColSort = args(145)
                    .TarifsColSort = args(146)
                    .ServicesColSort = args(147)

                    .GroupsDirectionSort = args(148)
                    .TarifsDirectionSort = args(149)
                    .ServicesDirectionSort = args(150)

                    .TiksColSort = args(151)
                    .TiksDirectionSort = args(152)

                    .WriteLogs = args(153)
                    .HideNoUseStockItems = args(154)

                    ' The per-user day statistics range is converted by DateFromUNIXtime on every
                    ' call.
                    .UserDaysStatDefDataRange1_1 = DateFromUNIXtime(args(155))
                    .UserDaysStatDefDataRange1_2 = DateFromUNIXtime(args(156))

                    ' From this index on, each field is read only when the payload is long enough.
                    ' Numeric fields also need IsNumeric to pass, and otherwise the property keeps
                    ' its previous value. A 158-element payload sets the first of these and leaves
                    ' the rest untouched.
                    If args.Length > 157 Then If IsNumeric(args(157)) Then .UnknownnMoneyStatDefDataRange1 = DateFromUNIXtime(args(157))
                    If args.Length > 158 Then If IsNumeric(args(158)) Then .UnknownnMoneyStatDefDataRange2 = DateFromUNIXtime(args(158))
                    If args.Length > 159 Then If IsNumeric(args(159)) Then .UnknownMoneySizeW = args(159)
                    If args.Length > 160 Then If IsNumeric(args(160)) Then .UnknownMoneySizeH = args(160)

                    If args.Length > 161 Then If IsNumeric(args(161)) Then .CashiersWindowWidth = args(161)
                    If args.Length > 162 Then If IsNumeric(args(162)) Then .CashiersWindowHeight = args(162)
                    If args.Length > 163 Then If IsNumeric(args(163)) Then .CashiersWindowFullScreen = args(163)

                    If args.Length > 164 Then If IsNumeric(args(164)) Then .RoutersWindowWidth = args(164)
                    If args.Length > 165 Then If IsNumeric(args(165)) Then .RoutersWindowHeight = args(165)
                    If args.Length > 166 Then If IsNumeric(args(166)) Then .RoutersWindowFullScreen = args(166)

                    If args.Length > 167 Then If IsNumeric(args(167)) Then .LogsWindowWidth = args(167)
                    If args.Length > 168 Then If IsNumeric(args(168)) Then .LogsWindowHeight = args(168)
                    If args.Length > 169 Then If IsNumeric(args(169)) Then .LogsWindowFullScreen = args(169)

                    If args.Length > 170 Then If IsNumeric(args(170)) Then .PluginsWindowWidth = args(170)
                    If args.Length > 171 Then If IsNumeric(args(171)) Then .PluginsWindowHeight = args(171)
                    If args.Length > 172 Then If IsNumeric(args(172)) Then .PluginsWindowFullScreen = args(172)

                    If args.Length > 173 Then If IsNumeric(args(173)) Then .BonusesWindowWidth = args(173)
                    If args.Length > 174 Then If IsNumeric(args(174)) Then .BonusesWindowHeight = args(174)
                    If args.Length > 175 Then If IsNumeric(args(175)) Then .BonusesWindowFullScreen = args(175)

                    If args.Length > 176 Then If IsNumeric(args(176)) Then .DiscountsWindowWidth = args(176)
                    If args.Length > 177 Then If IsNumeric(args(177)) Then .DiscountsWindowHeight = args(177)
                    If args.Length > 178 Then If IsNumeric(args(178)) Then .DiscountsWindowFullScreen = args(178)

                    If args.Length > 179 Then If IsNumeric(args(179)) Then .ShowAdditionalFields = args(179)

                    If args.Length > 180 Then If IsNumeric(args(180)) Then .ExitByCloseButton = args(180)

                    If args.Length > 181 Then If IsNumeric(args(181)) Then .SortAtMenuForm = args(181)

                    If args.Length > 182 Then If IsNumeric(args(182)) Then .CreateCardDstTariff = args(182)
                    If args.Length > 183 Then If IsNumeric(args(183)) Then .CreateCardDstGroup = args(183)
                    If args.Length > 184 Then If IsNumeric(args(184)) Then .CreateCardCount = args(184)
                    If args.Length > 185 Then If IsNumeric(args(185)) Then .CreateCardPaySize = args(185)
                    If args.Length > 186 Then If IsNumeric(args(186)) Then .CreateCardPayType = args(186)

                    If args.Length > 187 Then If IsNumeric(args(187)) Then .FieldsColSort = args(187)
                    If args.Length > 188 Then If IsNumeric(args(188)) Then .FieldsDirectionSort = args(188)

                    ' These export/import column lists are taken as raw text with no numeric
                    ' check.
                    If args.Length > 189 Then .ColumnsToExportStock = args(189)
                    If args.Length > 190 Then .ColumnsToImportStock = args(190)
                    If args.Length > 191 Then If IsNumeric(args(191)) Then .ShowInformer = args(191)
                    If args.Length > 192 Then 'в настройках еще могут значиться неиспользуемые строки  
                        ' The decimal separator is normalised before IsNumeric. A value written
                        ' with the other separator then passes the check and converts, instead of
                        ' being skipped.
                        args(192) = args(192).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        If IsNumeric(args(192)) Then .AlphaInformer = args(192)
                    End If
                    If args.Length > 193 Then If IsNumeric(args(193)) Then .LastStockTypeToExport = args(193)
                    If args.Length > 194 Then If IsNumeric(args(194)) Then .LastStockTypeToImport = args(194)

                    ' Separator characters and encodings for stock import/export are stored as raw
                    ' strings, so an empty field stores an empty value rather than being skipped.
                    If args.Length > 195 Then .ImportDataSerarationCharStock = args(195)
                    If args.Length > 196 Then .ExportDataSerarationCharStock = args(196)
                    If args.Length > 197 Then .ExportTextEncodingStock = args(197)
                    If args.Length > 198 Then .ImportTextEncodingStock = args(198)
                    If args.Length > 199 Then If IsNumeric(args(199)) Then .ExportDocumentTypeStock = args(199)
                    If args.Length > 200 Then If IsNumeric(args(200)) Then .ImportDocumentTypeStock = args(200)

                    ' The three report column layouts are read together and only when all of
                    ' positions 201..203 exist. They are applied only on first init, with the
                    ' usual "**" to "||" restoration.
                    If args.Length > 203 Then
                        If FirstInit Then
                            .Reports_AccessAllowColumns_Params = args(201).Replace("**", "||")
                            .Reports_AccessDenyColumns_Params = args(202).Replace("**", "||")
                            .Reports_OnlineColumns_Params = args(203).Replace("**", "||")
                        End If
                    End If
                    If args.Length > 204 Then If IsNumeric(args(204)) Then .FieldsSortEnabled = args(204)
                    If args.Length > 206 Then If IsNumeric(args(206)) Then .CashiersColSort = args(206)
                    If args.Length > 207 Then If IsNumeric(args(207)) Then .CashiersDirectionSort = args(207)
                    ' The printer name is stored as raw text, without the numeric check the
                    ' neighbouring fields use.
                    If args.Length > 208 Then .LastPrinterName = args(208)
                    If args.Length > 209 Then If IsNumeric(args(209)) Then .LastFiscalize = args(209)
                    If args.Length > 210 Then If IsNumeric(args(210)) Then .FormatMoney = args(210)
                    If args.Length > 211 Then If IsNumeric(args(211)) Then .MastersColSort = args(211)
                    If args.Length > 212 Then If IsNumeric(args(212)) Then .MastersDirectionSort = args(212)
                    If args.Length > 213 Then If IsNumeric(args(213)) Then .ImportTextStartRow = args(213)

                    If args.Length > 214 Then If IsNumeric(args(214)) Then .AutoResizeSerachBox = args(214)
                    ' The toponym import encoding and separator are raw strings like the stock
                    ' ones above.
                    If args.Length > 215 Then .ImportToponymsEncoding = args(215)
                    If args.Length > 216 Then .ImportToponymSerarationChar = args(216)

                    If args.Length > 217 Then If IsNumeric(args(217)) Then .RouterTypesWindowWidth = args(217)
                    If args.Length > 218 Then If IsNumeric(args(218)) Then .RouterTypesWindowHeight = args(218)
                    If args.Length > 219 Then If IsNumeric(args(219)) Then .RouterTypesWindowFullScreen = args(219)
                    If args.Length > 220 Then If IsNumeric(args(220)) Then .RouterTypesColSort = args(220)
                    If args.Length > 221 Then If IsNumeric(args(221)) Then .RouterTypesDirectionSort = args(221)

                    If args.Length > 222 Then If IsNumeric(args(222)) Then .CashierGroupsColSort = args(222)
                    If args.Length > 223 Then If IsNumeric(args(223)) Then .CashierGroupsDirectionSort = args(223)

                    If args.Length > 224 Then If IsNumeric(args(224)) Then .CashierGroupsWindowWidth = args(224)
                    If args.Length > 225 Then If IsNumeric(args(225)) Then .CashierGroupsWindowHeight = args(225)
                    If args.Length > 226 Then If IsNumeric(args(226)) Then .CashierGroupsWindowFullScreen = args(226)

                    If args.Length > 227 Then If IsNumeric(args(227)) Then .OnlyCanonicalIPrange = args(227)

                    If args.Length > 228 Then If IsNumeric(args(228)) Then .ScheduledPayingSizeW = args(228)
                    If args.Length > 229 Then If IsNumeric(args(229)) Then .ScheduledPayingSizeH = args(229)

                    If args.Length > 230 Then If IsNumeric(args(230)) Then .ShowChatAIalerts = args(230)
                    If args.Length > 231 Then If IsNumeric(args(231)) Then .ChatAISizeW = args(231)
                    If args.Length > 232 Then If IsNumeric(args(232)) Then .ChatAISizeH = args(232)
                    If args.Length > 233 Then If IsNumeric(args(233)) Then .ChatAIpanelV = args(233)
                    If args.Length > 234 Then If IsNumeric(args(234)) Then .ChatAIpanelH = args(234)

                    If args.Length > 235 Then If IsNumeric(args(235)) Then .UseEmail = args(235)
                    If args.Length > 236 Then If IsNumeric(args(236)) Then .UseEmail2 = args(236)
                    ' Unlike the other trailing fields, these three are reset on every call when
                    ' missing or non-numeric. UseEmail3 and AutoHideAIalerts default to True, and
                    ' OpenChatImagesInExternalBrowser defaults to False, so an older short payload
                    ' overwrites any earlier value with the default.
                    If args.Length > 237 Then
                        If IsNumeric(args(237)) Then
                            .UseEmail3 = args(237)
                        Else
                            .UseEmail3 = True
                        End If
                    Else
                        .UseEmail3 = True
                    End If
                    If args.Length > 238 Then
                        If IsNumeric(args(238)) Then
                            .AutoHideAIalerts = args(238)
                        Else
                            .AutoHideAIalerts = True
                        End If
                    Else
                        .AutoHideAIalerts = True
                    End If
                    If args.Length > 239 Then
                        If IsNumeric(args(239)) Then
                            .OpenChatImagesInExternalBrowser = args(239)
                        Else
                            .OpenChatImagesInExternalBrowser = False
                        End If
                    Else
                        .OpenChatImagesInExternalBrowser = False
                    End If

                    ' The font is taken as raw text, with no numeric check, when present.
                    If args.Length > 240 Then .MainWindowFont = args(240)
                    If args.Length > 241 Then If IsNumeric(args(241)) Then .UseEmail4 = args(241)
                    If args.Length > 242 Then If IsNumeric(args(242)) Then .TelnetsColSort = args(242)
                    If args.Length > 243 Then If IsNumeric(args(243)) Then .TelnetsDirectionSort = args(243)
                    If args.Length > 244 Then If IsNumeric(args(244)) Then .ConnectionReportSizeW = args(244)
                    If args.Length > 245 Then If IsNumeric(args(245)) Then .ConnectionReportSizeH = args(245)
                    If args.Length > 246 Then If IsNumeric(args(246)) Then .LastConnectionReportSize = args(246)

                End With
            End If
        Catch ex As Exception
            ' The exception is only logged. Parsing stops at the failing field, and fields applied
            ' before it keep their new values.
            ErrorToLog(ex)
        End Try

        ' Clearing FirstInit in its own Try makes it happen even after a parse failure or a
        ' payload of 10 characters or fewer. First-init-only fields skipped that way are then not
        ' applied on later calls.
        Try
            If FirstInit Then FirstInit = False
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
