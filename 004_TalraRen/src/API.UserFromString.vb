' Turns one serialized client record into a Client object graph. The record is split on DVD into
' positional fields, and nested lists inside single fields are split again on their own markers
' ("/|\", "/\", "*", "^", "||"). GUIDs are resolved through lookups to MikroTik, tariff, group,
' interface and money-account objects. PPP_Auth and FieldsList are read as reference lists while
' parsing, so both must be filled before CreateUserFromString2 runs. Before each decimal field is
' converted, Core.BadDecimalSeparator is swapped for Core.GoodDecimalSeparator so the conversion
' sees the separator it expects.
Partial Public Class API

#Region "Параметры сетевых подключений"
    ''' <summary>
    ''' Authorization names matched by position. The record value is lower-cased before IndexOf, so
    ''' entries must be lower case to match. If this list is Nothing, parsing throws into the outer
    ''' Catch and no client is returned.
    ''' </summary>
    Private PPP_Auth As List(Of String)

#End Region

#Region "Значения паответров учеток, тарифов, платёжных счетов, оборудования для блока полей"
    ''' <summary>
    ''' Custom field definitions. Each client parsed with personal-info permission gets one
    ''' FieldInfo per entry here, seeded with a type default, before the stored values overwrite it.
    ''' </summary>
    Friend FieldsList As List(Of Fields)
#End Region
    ''' <summary>
    ''' Top-level field separator of a client record. It must not appear inside any field value, or
    ''' every later positional index would shift.
    ''' </summary>
    Friend DVD As Char

#Region "Создание объекта класса Client из строки"
    ''' <summary>
    ''' Builds a Client from one record split on DVD, using fixed field positions. A failure
    ''' outside the per-item Try blocks is logged and returns Nothing, so callers must handle a
    ''' missing client. A bad connected service, scheduled payment or custom field is only
    ''' logged and skipped. With Parent, the record is read into that client (its parts made anew
    ''' with it as their parent), as a refresh of an object the caller holds.
    ''' </summary>
    Friend Function CreateUserFromString2(ByVal Usr As String, Optional Parent As Client = Nothing) As Client
        Try
            Dim VIA_Parse_Delimetr_Expand As Boolean = False
            ' Fields are positional: index 0 is the client ID and 127 the GUID. A record too short
            ' for any index read below throws into the outer Catch and yields Nothing.
            Dim ttTEMP = Usr.Split(DVD)
            Dim ClientID = CLng(ttTEMP(0))
            Dim GUID = CLng(ttTEMP(127))
            Dim AccountsCount As Integer = CInt(ttTEMP(123))
            ' The New is evaluated only when Parent is Nothing, so a refresh writes into the
            ' caller's existing instance.
            Dim NewUser As Client = If(Parent, New Client(ClientID, API_BG))
            NewUser._GUID2 = GUID
            Dim NewA As New List(Of Client.AutorizeInfo.AccountsInfo)
            ' Field 1 holds every network account, separated by "/|\". Each account is a "/\" list
            ' whose parts 0 to 19 are read. Items with 8 or fewer parts, such as the empty item
            ' left by an empty field, are skipped.
            Dim Accounts As String() = Split(ttTEMP(1), "/|\")
            ' _In and _Out total parts 0 and 1 of each account for StatusInfo. For example, 100
            ' and 250 give 350. Because they are Long, each Double sum is rounded to a whole
            ' number on assignment.
            Dim _In As Long = 0
            Dim _Out As Long = 0
            For Each _Account In Accounts
                Dim cc As String() = Split(_Account, "/\")
                If (cc.Length > 8) Then
                    Dim NetAddress As String = cc(11), LAN_Interface = cc(12), PasswordForClientPasswordAccouns As String = cc(13)
                    Dim CheckMac = CBool(cc(14))
                    Dim WanInterface As String = cc(16)
                    Dim LAN_VID As Long = cc(15)
                    Dim Dat As DateTime = Core.DateFromBinary(CLng(cc(18)))

                    ' Parts 2 to 7 are decimals. Normalising the separator first lets IsNumeric
                    ' and CDec below accept them, and a part that is still non-numeric becomes
                    ' zero instead of throwing.
                    cc(2) = cc(2).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                    cc(3) = cc(3).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                    cc(4) = cc(4).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                    cc(5) = cc(5).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                    cc(6) = cc(6).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                    cc(7) = cc(7).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                    _In += CDbl(cc(0))
                    _Out += CDbl(cc(1))
                    ' The argument order differs from the part order: parts 6 and 7 come before 2
                    ' to 5, parts 17 and 18 are the two dates, and a fixed 0 fills the third slot.
                    NewA.Add(New Client.AutorizeInfo.AccountsInfo(NetAddress, LAN_Interface, 0, PasswordForClientPasswordAccouns, NewUser,
                                                                  Core.DateFromBinary(CLng(cc(17))), Core.DateFromBinary(CLng(cc(18))),
                      CDbl(If(IsNumeric(cc(6)), CDec(cc(6)), Decimal.Zero)),
                      CDbl(If(IsNumeric(cc(7)), CDec(cc(7)), Decimal.Zero)),
                      CDbl(If(IsNumeric(cc(2)), CDec(cc(2)), Decimal.Zero)),
                      CDbl(If(IsNumeric(cc(3)), CDec(cc(3)), Decimal.Zero)),
                      CDbl(If(IsNumeric(cc(4)), CDec(cc(4)), Decimal.Zero)),
                      CDbl(If(IsNumeric(cc(5)), CDec(cc(5)), Decimal.Zero)), cc(9),
                      cc(10), CInt(cc(19)), cc(8), CheckMac, WanInterface, LAN_VID))

                End If
            Next
            ' Status takes its flags from fields 3, 98, 66 (negated) and 171, plus the summed
            ' counters. Its block reasons, router list and recommended payment are assigned
            ' further down.
            NewUser.Status = New Client.StatusInfo(CBool(ttTEMP(3)), CBool(ttTEMP(98)), NewUser, ttTEMP(6), Not CBool(ttTEMP(66)),
                                                   _In, _Out, CInt(ttTEMP(68)), CInt(ttTEMP(69)), CBool(ttTEMP(171)))
            Dim ConS As New List(Of Client.BillingInfo.ConnectedServiceInfo)
            ' Field 65 lists connected services separated by "/\", each split on "*" with at least
            ' 14 parts. A malformed entry throws inside its own Try, is logged, and the remaining
            ' services still load.
            Dim lCon = Strings.Split(ttTEMP(65), "/\")
            For Each _temp In lCon
                Dim cc As String() = _temp.Split("*")
                Try
                    If (cc.Length > 13) Then

                        Dim CS As New Client.BillingInfo.ConnectedServiceInfo(CLng(cc(0)), Nothing, Core.DateFromBinary(CLng(cc(1))), CLng(cc(2)), Core.DateFromBinary(CLng(cc(9))), NewUser)
                        If Not IsNothing(CS) Then
                            ' The service is added to the list before its personal-fee members are
                            ' set, which works because the list holds the same object reference.
                            ConS.Add(CS)
                            ' Rounds to 2 decimals away from zero, so 0.125 becomes 0.13 rather
                            ' than the banker's-rounding result 0.12.
                            CS._PersonalFee = CType(Math.Round(CSng(cc(4).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero), Single)
                            CS._PersonalFeeAlgoritm = CType(CInt(cc(3)), API.PersonalFeeAlgoritmType)
                            CS._PersonalFeeAutoDisable = CBool(cc(5))
                            CS._PersonalFeeAutoDisableDate = Core.DateFromBinary(CLng(cc(6)))
                            CS._PersonalFeeDisableAtTariffChanged = CBool(cc(13))
                        End If
                    End If
                Catch ex As Exception
                    Core.ErrorToLog(ex)
                End Try
            Next


            ' Field 76 holds scheduled payments separated by "^", each split on "*" into UNIX
            ' time, amount, text, integer and period type. Entries with 4 or fewer parts,
            ' including the empty one an empty field produces, are dropped.
            Dim aQ As String() = ttTEMP(76).Split("^")
            Dim sP As New List(Of Client.BillingInfo.ScheduledPayingInfo)
            If Not IsNothing(aQ) Then
                For Each iQ As String In aQ
                    Try
                        Dim uYk As String() = iQ.Split("*")
                        If uYk.Length > 4 Then sP.Add(New Client.BillingInfo.ScheduledPayingInfo(Core.DateFromUNIXtime(CLng(uYk(0))), CSng(uYk(1).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), uYk(2), NewUser, CInt(uYk(3)), CType(uYk(4), ScheduledPayingPeriodType)))
                    Catch ex As Exception
                        Core.ErrorToLog(ex)
                    End Try
                Next
            End If

            Dim StynFC = CBool(ttTEMP(134))
            Dim P_Auth As Integer = PPP_Auth.IndexOf(ttTEMP(101).ToLower)
            ' If field 134 is set, the type is always HotSpot. Otherwise, a field 101 value found
            ' at index i in PPP_Auth gives AuthorizationType value i+2, so index 1 yields 3. A
            ' value not found gives IP_MAC.
            Dim AcType As AuthorizationType
            If P_Auth = -1 And Not StynFC Then
                AcType = AuthorizationType.IP_MAC
            ElseIf StynFC Then
                AcType = AuthorizationType.HotSpot
            ElseIf P_Auth > -1 Then
                AcType = CType(P_Auth + 2, AuthorizationType)
            End If

            NewUser.Authorize = New Client.AutorizeInfo(NewA, AcType, NewUser, ttTEMP(63))
            ' Field 4 is a "*" list of router GUIDs. Non-numeric items and GUIDs that
            ' FindMikroTikIndexFromGUID cannot resolve are skipped, and an exception just ends the
            ' loop, keeping the routers found so far.
            Dim MtT As New List(Of MikroTik)
            Try
                For Each ttt In Split(ttTEMP(4), "*")
                    If IsNumeric(ttt) Then
                        Dim _MT As MikroTik = FindMikroTikIndexFromGUID(CLng(ttt))
                        If Not IsNothing(_MT) Then MtT.Add(_MT)
                    End If
                Next
            Catch
            End Try
            ' Field 18 holds "/\"-separated "guid*text" pairs, and pairs with empty text are
            ' ignored. A router that appears twice makes Dictionary.Add throw, which silently
            ' stops the loop and keeps the earlier pairs.
            Dim MtG As New Dictionary(Of MikroTik, String)
            Try
                For Each ttt In Split(ttTEMP(18), "/\")
                    Dim ppp As String() = ttt.Split("*")
                    If ppp.Length > 1 Then
                        If IsNumeric(ppp(0)) And ppp(1).Length > 0 Then
                            Dim _MT As MikroTik = FindMikroTikIndexFromGUID(CLng(ppp(0)))
                            If Not IsNothing(_MT) Then MtG.Add(_MT, ppp(1))
                        End If
                    End If
                Next
            Catch
            End Try
            ' Billing takes its tariffs from fields 31/125 and 28/126 and its group from 17/124.
            ' It also takes the services, scheduled payments and router map built above, so those
            ' must be complete first. Field 38 is read three times (twice as Boolean, once as
            ' Integer) for the speed limits, and field 78 is BASE64 text passed to GetTimeBill.
            NewUser.Billing = New Client.BillingInfo(Core.DateFromBinary(CLng(ttTEMP(95))), Core.DateFromBinary(CLng(ttTEMP(135))),
                                                     FindTarifIndexFromGUID(CLng(ttTEMP(31)), CInt(ttTEMP(125))), CSng(ttTEMP(2).Replace(Core.BadDecimalSeparator,
                    Core.GoodDecimalSeparator)),
                    Core.DateFromBinary(CLng(ttTEMP(197))), CSng(ttTEMP(143).Replace(Core.BadDecimalSeparator,
                    Core.GoodDecimalSeparator)), CSng(ttTEMP(198).Replace(Core.BadDecimalSeparator,
                    Core.GoodDecimalSeparator)), FindTarifIndexFromGUID(CLng(ttTEMP(28)), CInt(ttTEMP(126))),
                    Core.DateFromBinary(CLng(ttTEMP(21))), ConS,
                    Core.DateFromBinary(CLng(ttTEMP(141))), FindGroupIndexFromGUID(CLng(ttTEMP(17)), CInt(ttTEMP(124))), CSng(ttTEMP(22).Replace(Core.BadDecimalSeparator,
                    Core.GoodDecimalSeparator)), CType(ttTEMP(23), PersonalCreditAlgoritmType), CSng(ttTEMP(24)), CType(ttTEMP(25), PersonalFeeAlgoritmType),
                                                     Core.DateFromBinary(CLng(ttTEMP(106))), CLng(ttTEMP(34)), CLng(ttTEMP(132)), CLng(ttTEMP(30)),
                                                     NewUser, CInt(ttTEMP(8)), sP, Core.DateFromBinary(CLng(ttTEMP(15))), MtG, New Client.BillingInfo.SpeedLimitsInfo(NewUser, CLng(ttTEMP(32)),
                   CLng(ttTEMP(33)), CInt(ttTEMP(11)), CInt(ttTEMP(12)), CBool(ttTEMP(38)), GetTimeBill(NewUser, Core.BASE64ToString(ttTEMP(78))),
                    CBool(ttTEMP(38)), CInt(ttTEMP(38)), CBool(ttTEMP(37)), CSng(ttTEMP(26).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), CType(ttTEMP(27), GuaranteedSpeedAlgoritmType)),
                                                     CBool(ttTEMP(9)), Core.DateFromBinary(CLng(ttTEMP(72))), Core.DateFromBinary(CLng(ttTEMP(73))),
                                                     Core.DateFromBinary(CLng(ttTEMP(79))), CStr(ttTEMP(131)), Core.DateFromBinary(CLng(ttTEMP(201))), Core.DateFromBinary(CLng(ttTEMP(108))))
            ' CType to an enum does no range check, so an unknown code is kept as a bare number
            ' rather than rejected.
            NewUser.Status._BlockReason = CType(CInt(ttTEMP(111)), BlockReasonType)
            NewUser.Status._AuthorizedAt = MtT
            NewUser.Status._DelayedFeeBlockReason = CType(CInt(ttTEMP(167)), DelayedFeeBlockReasonType)
            NewUser.Status._RecomendedPay = CSng(ttTEMP(112).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator))
            ' Field 139 is an interface name, resolved by name rather than by GUID.
            NewUser.Billing._WAN_Interface = FindInterfaceIndexFromName(ttTEMP(139))

            NewUser.Billing._MoneyAccount = FindMoneyAccountFromGUID(CLng(ttTEMP(188)))
            ' Fields 235 to 237 are optional. Each is read only when the record is long enough;
            ' otherwise the member keeps whatever the Billing constructor gave it.
            If ttTEMP.Length > 236 Then NewUser.Billing._PromisePaymentPrevCost = CSng(ttTEMP(236).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator))
            If ttTEMP.Length > 235 Then NewUser.Billing._PromisedPaymentLastDate = Core.DateFromBinary(CLng(ttTEMP(235)))
            If ttTEMP.Length > 237 Then NewUser.Billing._CanStopReservingAt = Core.DateFromBinary(CLng(ttTEMP(237)))

            ' Monthly limits use fields 202 to 211 and date 183. The daily limits on the next line
            ' use 212 to 220 and date 184, the same layout with one Boolean fewer.
            NewUser.Billing.MonthTrafLimits = New Client.BillingInfo.MonthLimitsInfo(CDec(ttTEMP(202).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), NewUser, CLng(ttTEMP(203)), CLng(ttTEMP(204)), CSng(ttTEMP(205).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), CLng(ttTEMP(206)), CLng(ttTEMP(207)), CSng(ttTEMP(208).Replace(Core.BadDecimalSeparator,
                    Core.GoodDecimalSeparator)), CBool(ttTEMP(209)), CBool(ttTEMP(210)), CBool(ttTEMP(211)), Core.DateFromBinary(CLng(ttTEMP(183))))
            NewUser.Billing.DayTrafLimits = New Client.BillingInfo.DayLimitsInfo(CDec(ttTEMP(212).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), NewUser, CLng(ttTEMP(213)), CLng(ttTEMP(214)), CSng(ttTEMP(215).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), CLng(ttTEMP(216)), CLng(ttTEMP(217)), CSng(ttTEMP(218).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), CBool(ttTEMP(219)), CBool(ttTEMP(220)), Core.DateFromBinary(CLng(ttTEMP(184))))
            ' Personal data is parsed only for a cashier with ShowPersonalInfo. Without that
            ' permission PersonalData becomes Nothing, dropping any earlier data on a refresh, so
            ' consumers must check it.
            If CheckPermission(CashierPermission.ShowPersonalInfo) Then
                ' The full name joins fields 83, 82 and 84 with spaces, and the same three fields
                ' are also passed separately near the end of the list.
                NewUser.PersonalData = New Client.PersonalDataInfo(ttTEMP(83) + " " + ttTEMP(82) + " " + ttTEMP(84), ttTEMP(39), ttTEMP(44), ttTEMP(45), ttTEMP(52), ttTEMP(56), ttTEMP(49), ttTEMP(59), ttTEMP(51), ttTEMP(57), Core.DateFromBinary(CLng(ttTEMP(43))), ttTEMP(60), ttTEMP(41), ttTEMP(61), ttTEMP(55), ttTEMP(53), ttTEMP(54), ttTEMP(42), ttTEMP(58), ttTEMP(46), ttTEMP(47), NewUser, ttTEMP(40), ttTEMP(62), ttTEMP(48), ttTEMP(136), ttTEMP(137), ttTEMP(140), ttTEMP(86), Core.DateFromBinary(CLng(ttTEMP(87))), ttTEMP(88), ttTEMP(89), ttTEMP(90), ttTEMP(128), ttTEMP(129), ttTEMP(130), ttTEMP(82), ttTEMP(83), ttTEMP(84), ttTEMP(164), CSng(ttTEMP(191).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), CBool(ttTEMP(192)))
                NewUser.PersonalData._ZIP_CODE = CLng(ttTEMP(193))
                Try
                    ' The list is cleared first, then refilled with one FieldInfo per definition.
                    ' Text and list types default to an empty string, numbers to 0, dates to
                    ' Date.MinValue and flags to 0, while any other type keeps an empty string.
                    NewUser.PersonalData._Fields.Clear()
                    For Each uFF In FieldsList
                        Try
                            Dim FV As Object = ""
                            Select Case uFF.FieldType
                                Case FieldTypeInfo.TextValue, FieldTypeInfo.ListValue
                                    FV = ""
                                Case FieldTypeInfo.NumValue
                                    FV = CSng(0)
                                Case FieldTypeInfo.DateValue
                                    FV = Date.MinValue
                                Case FieldTypeInfo.FlagValue
                                    FV = 0
                            End Select
                            NewUser.PersonalData._Fields.Add(New Client.PersonalDataInfo.FieldInfo(uFF.GUID, FV, uFF, NewUser.PersonalData))
                        Catch ex As Exception
                            Core.ErrorToLog(ex)
                        End Try
                    Next
                    ' Field 151 stores "/\"-separated "fieldGUID*value" pairs. A GUID with no
                    ' matching default FieldInfo is ignored, and a value that fails to convert is
                    ' logged without touching the other fields.
                    Dim XXX As String = ttTEMP(151)
                    For Each xxxtemp In Split(XXX, "/\")
                        Dim yyyValue As String() = xxxtemp.Split("*")
                        If yyyValue.Length > 1 Then
                            Try
                                Dim xUsrInfo As Client.PersonalDataInfo.FieldInfo = FindFieldInUser(NewUser.PersonalData, CLng(yyyValue(0)))
                                If Not IsNothing(xUsrInfo) Then
                                    ' -1 and 0 are the fallback parent object ID and amount, so
                                    ' simple field types always store these fallbacks.
                                    Dim hLue As Object = ""
                                    Dim hLue1 As Long = -1
                                    Dim hLue2 As Object = 0
                                    Select Case xUsrInfo._ParentField.FieldType
                                        Case FieldTypeInfo.ListValue, FieldTypeInfo.TextValue
                                            hLue = yyyValue(1)
                                        Case FieldTypeInfo.NumValue
                                            hLue = CDec(yyyValue(1).Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator))
                                        Case FieldTypeInfo.DateValue
                                            hLue = Core.DateFromBinary(CLng(yyyValue(1)))
                                        Case FieldTypeInfo.FlagValue
                                            hLue = CInt(yyyValue(1))
                                        Case FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                                            hLue = yyyValue(1)
                                        Case FieldTypeInfo.Stock, FieldTypeInfo.Traffic, FieldTypeInfo.File
                                            ' Stock, Traffic and File values pack several parts
                                            ' joined by "||".
                                            Dim dLue As Object = Split(yyyValue(1), "||")
                                            Select Case xUsrInfo._ParentField.FieldType

                                                ' Stock is "name||id||amount". The id and amount are
                                                ' taken only when exactly three parts exist and both
                                                ' are numeric; "a||12||3.5" gives the value "a", id
                                                ' 12 and amount 3.5.
                                                Case FieldTypeInfo.Stock
                                                    hLue = dLue(0)
                                                    If dLue.Length = 3 Then
                                                        dLue(2) = dLue(2).ToString.Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
                                                        If IsNumeric(dLue(1)) And IsNumeric(dLue(2)) Then
                                                            hLue1 = CLng(dLue(1))
                                                            hLue2 = CDec(dLue(2))
                                                        End If
                                                    End If

                                                ' File is "value||id". Any other part count leaves
                                                ' the empty-string value and -1 id.
                                                Case FieldTypeInfo.File
                                                    If dLue.Length = 2 Then
                                                        If IsNumeric(dLue(1)) Then hLue1 = CLng(dLue(1))
                                                        hLue = dLue(0)
                                                    End If
                                                ' Traffic needs six parts. They are stored as a
                                                ' ULong array in the amount slot, and part 0 is also
                                                ' kept as the text value. Only part 1 is checked as
                                                ' numeric, so another bad part throws and this field
                                                ' is logged and skipped.
                                                Case FieldTypeInfo.Traffic
                                                    If dLue.Length = 6 Then
                                                        If IsNumeric(dLue(1)) Then hLue2 = New ULong() {CULng(dLue(0)), CULng(dLue(1)), CULng(dLue(2)), CULng(dLue(3)), CULng(dLue(4)), CULng(dLue(5))}
                                                        hLue = dLue(0)
                                                    End If

                                            End Select
                                    End Select
                                    xUsrInfo._FieldValue = hLue
                                    xUsrInfo._ParentObjectID = hLue1
                                    xUsrInfo._ParentObjectAmount = hLue2
                                End If
                            Catch ex As Exception
                                Core.ErrorToLog(ex)
                            End Try
                        End If
                    Next
                Catch ex As Exception
                    Core.ErrorToLog(ex)
                End Try
                ' _AddressComponents must hold at least seven slots, filled from fields 224 to
                ' 230. These writes sit outside the custom-field Try, so a short record fails the
                ' whole parse here.
                NewUser.PersonalData._AddressComponents(0) = ttTEMP(224)
                NewUser.PersonalData._AddressComponents(1) = ttTEMP(225)
                NewUser.PersonalData._AddressComponents(2) = ttTEMP(226)
                NewUser.PersonalData._AddressComponents(3) = ttTEMP(227)
                NewUser.PersonalData._AddressComponents(4) = ttTEMP(228)
                NewUser.PersonalData._AddressComponents(5) = ttTEMP(229)
                NewUser.PersonalData._AddressComponents(6) = ttTEMP(230)

            Else
                NewUser.PersonalData = Nothing
            End If
            Return NewUser
        Catch ex As Exception
            ' Any error not caught above ends here: it is logged and Nothing is returned. When
            ' Parent was given, that object may already have been partly overwritten.
            Core.ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
#End Region

End Class
