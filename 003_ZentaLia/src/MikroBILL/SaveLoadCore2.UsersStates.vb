' Turns one subscriber into a single text record. The values are read from the user's
' authorization, billing, personal-info, traffic-limit and active-state parts in a fixed order,
' and each value is followed by DvD, so a reader splits on DvD and takes each field by its
' position. Lists inside the user (IP/MAC entries, services, scheduled payments, custom fields,
' the friendly-access log) are flattened into sub-records that use their own separators: "/\",
' "/|\", "*", "^", "||" and ";". Shared state comes from Core_Base: the shutdown flag, NullTarif,
' and helpers that compute the turbo, reservation, promised-pay and friendly-access status when
' the record is built.
Imports System.Text
Imports System.IO
Imports System.Text.Encoding
Imports System.Text.RegularExpressions
Imports MikroBILL.User
Imports MikroBILL.Tarif
Imports MikroBILL.NetFlowExporter
Imports MikroBILL.Settings
Imports MikroBILL.ConversionMiniLibrary

Namespace ZentaLia
Partial Class SaveLoadCore2
    ''' <summary>
    ''' Builds one subscriber record. Fields are joined by DvD, and a field's position in the record
    ''' is its meaning. Every field is always written, even when empty, so that later positions do
    ''' not shift. With IsMikroREMOTE set, the connection block, the last activity time, the PPP
    ''' uptimes, the Speed and Traffic custom fields and the friendly-access seconds are left out.
    ''' With SafeAction set, the turbo/promise field is the cached one. The result is "" on shutdown
    ''' or on any exception.
    ''' </summary>
    Friend Function GetUsersStates(USR As User, NumID As Integer, IsMikroREMOTE As Boolean, Optional SafeAction As Boolean = True) As String
        Try
            If Core_Base.ExitInitialized Then Return ""
            ' arpbld is one scratch buffer reused for every nested list. It is emptied (Length = 0
            ' or Clear) before each reuse. Dropping one of those resets would copy the previous
            ' list into the next field.
            Dim arpbld As New StringBuilder(512)
            With USR
                If Not IsMikroREMOTE Then
                    ' Entries are written from the last index down to 0, so entry 0 is always the
                    ' last sub-record in this field. Each entry ends with "/|\" and its inner
                    ' values end with "/\". Two entries give "[entry 1]/|\[entry 0]/|\".
                    For iz = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                        With .Autorize.IP_MAC(iz)
                            arpbld.Append(.CurRx & "/\" & .CurTx & "/\" & .CurDayTraffic & "/\" & .CurDayTrafficOut & "/\" & .CurMonthTraffic & "/\" & .CurMonthTrafficOut & "/\" & .Traffic & "/\" & .TrafficOut & "/\" & .PPP_IP & "/\")
                            ' Entry 0 carries the user's main login and password from Autorize.
                            ' Every other entry carries its own AdditionalCrendential pair, so a
                            ' reader must map the last entry back to the main credentials.
                            If iz = 0 Then
                                arpbld.Append(USR.Autorize.Login & "/\" & USR.Autorize.Pass & "/\")
                            Else
                                arpbld.Append(.AdditionalCrendential.Login & "/\" & .AdditionalCrendential.Pass & "/\")
                            End If
                            ' Flags go through Int and dates through DateToBinary, so they appear
                            ' in numeric form. A reader has to undo the same conversions at these
                            ' positions.
                            arpbld.Append(._IP & "/\" & .MAC & "/\" & .Comment & "/\" & Int(.IsWhiteIP) & "/\" & .GUID & "/\" & .CallerID & "/\" & DateToBinary(.CreationDate) & "/\" & DateToBinary(.LastActiveTime) & "/\" & .Acc_index & "/|\")
                        End With
                    Next
                End If
                ' 3072 only presizes the builder; a record may grow past it.
                Dim sb As New StringBuilder(3072)
                ' ShortGUID is field 0. The IP/MAC block is field 1; in MikroREMOTE mode it stays
                ' empty but keeps its DvD, so field 2 is still the money.
                sb.Append(.Autorize.ShortGUID)
                sb.Append(DvD)
                ' Appends the text arpbld holds at this point, which is the IP/MAC block built
                ' above.
                If Not IsMikroREMOTE Then sb.Append(arpbld)
                sb.Append(DvD)
                sb.Append(.Billing.Money)
                sb.Append(DvD)
                sb.Append(Int(.Billing.Connected))
                sb.Append(DvD)
                Dim tiksstr As String = ""
                ' The activity ticks are copied into a list and each value is followed by "*". The
                ' trailing "*" is then trimmed: {5, 12} becomes "5*12*" and then "5*12". An empty
                ' collection gives an empty field.
                Dim tikslst As New List(Of Long)
                tikslst.AddRange(USR.ActiveState.LastActivityTiksGUID)
                For Each i In tikslst
                    tiksstr &= i & "*"
                Next
                sb.Append(tiksstr.TrimEnd("*"c))
                sb.Append(DvD)
                ' In remote mode this position is left empty but keeps its DvD.
                If Not IsMikroREMOTE Then sb.Append(DateToBinary(.ActiveState.LastActiveTime))
                sb.Append(DvD)
                sb.Append(.ActiveState.HostName)
                sb.Append(DvD)
                sb.Append(Int(.ActiveState.ConnectedAgent))
                sb.Append(DvD)
                sb.Append(.ActiveState.DaysToStop3)
                sb.Append(DvD)
                sb.Append(Int(.Billing.AutoPromisePay))
                ' The second DvD right after this one leaves an empty field between AutoPromisePay
                ' and BurstProz. It holds a position, so every later field keeps its index.
                sb.Append(DvD)
                sb.Append(DvD)
                sb.Append(.Billing.BurstProz)
                sb.Append(DvD)
                sb.Append(.Billing.BurstTime)
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.CreationDate))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.DelayedPayStartIn))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.FeeDate))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.FeeTime))
                sb.Append(DvD)
                sb.Append(.Billing.Group.GUID)
                sb.Append(DvD)
                ' The client's balancing interface is one name for all routers (ParentTik -1);
                ' the entry keeps its own "/\" terminator, so unlike the ticks field this one ends
                ' with a separator.
                If Not String.IsNullOrEmpty(USR.Billing.LanFromBallance) Then sb.Append("-1*" & USR.Billing.LanFromBallance & "/\")
                ' Ends the balancing-interface field. That field is empty when LanFromBallance is
                ' null or empty.
                sb.Append(DvD)
                sb.Append(.Billing.MasterGUID)
                sb.Append(DvD)
                sb.Append(.Billing.NextTarif)
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.NextTarifChangeDate))
                sb.Append(DvD)
                sb.Append(.Billing.PersonalCredit)
                sb.Append(DvD)
                sb.Append(CType(.Billing.PersonalCreditAlgoritm, Integer))
                sb.Append(DvD)
                sb.Append(.Billing.PersonalFee)
                sb.Append(DvD)
                sb.Append(CType(.Billing.PersonalFeeAlgoritm, Integer))
                sb.Append(DvD)
                sb.Append(.Billing.PersonalGuarantieedSpeed)
                sb.Append(DvD)
                sb.Append(.Billing.PersonalGuarantieedType)
                sb.Append(DvD)
                ' The raw previous-tariff GUID field is written here. The previous tariff's index
                ' is written much later, next to the other Ind values.
                sb.Append(.Billing._PrevTarifGUID)
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.ReservationStart))
                sb.Append(DvD)
                sb.Append(.Billing.ReservingParentGUID)
                sb.Append(DvD)
                sb.Append(.Billing.Tarif.GUID)
                sb.Append(DvD)
                sb.Append(.Billing.TopRx)
                sb.Append(DvD)
                sb.Append(.Billing.TopTx)
                sb.Append(DvD)
                sb.Append(.Billing.TurboGUID)
                sb.Append(DvD)
                sb.Append(.Billing.TurboLen)
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.TurboStartIn))
                sb.Append(DvD)
                sb.Append(Int(.Billing.UsePersonalGuarantieedSpeed))
                sb.Append(DvD)
                sb.Append(Int(.Billing.UsePersonalSpeed))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Address)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Address2)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Bank)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.BIK)
                sb.Append(DvD)
                sb.Append(DateToBinary(.PersonalInfo.BornDate))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.BornIn)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Comments)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Comments2)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Comments3)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Comments4)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Contract)
                sb.Append(DvD)
                ' Empty placeholder after Contract. It keeps HomeTel and the fields after it at
                ' fixed positions.
                sb.Append("")
                sb.Append(DvD)
                sb.Append(.PersonalInfo.HomeTel)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.ICQ)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.INN)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.KPP)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.KS)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Mail)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.MobileTel)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.OGRN)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Passport)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Principal)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.RS)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Skype)
                sb.Append(DvD)
                sb.Append(.Autorize.Client)
                sb.Append(DvD)
                sb.Append(.Billing.DelayedFeeLen)
                sb.Append(DvD)
                ' Empties the scratch buffer, which still holds the IP/MAC block, before the
                ' services list is built in it.
                arpbld.Length = 0
                Dim modcl As Integer = .Billing.CurServices.Count - 1
                ' Services are written from last to first. Each service is one sub-record: inner
                ' values joined with "*", ending with "/\". Zero services give an empty field.
                For iz As Integer = modcl To 0 Step -1
                    Dim sr = .Billing.CurServices(iz)
                    ' BlockedWithNoMoney and BlockedWithNoMoney2 are merged with Or into one flag,
                    ' so a reader cannot tell which of the two was set. StartDate, LastFeeDate,
                    ' PersonalFeeDisableTime and PlanedDisableDate go through DateToBinary; the
                    ' amounts and the multiplier are written as they are.
                    arpbld.Append(sr.DstGUID & "*" & DateToBinary(sr.LastFeeDate) & "*" & sr.CurPays & "*" & CType(sr.PersonalFeeAlgoritm, Integer) & "*" & sr.PersonalFee & "*" & Int(sr.PersonalFeePlaneDisable) & "*" & DateToBinary(sr.PersonalFeeDisableTime) & "*" & Int(sr.BlockedWithNoMoney Or sr.BlockedWithNoMoney2) & "*" & sr.Tag & "*" & DateToBinary(sr.StartDate) & "*" & sr.PlanedState & "*" & DateToBinary(sr.PlanedDisableDate) & "*" & sr.StockMultiplier & "*" & Int(sr.PersonalFeeDisableAtTariffChanged) & "/\")
                Next
                sb.Append(arpbld)
                sb.Append(DvD)
                sb.Append(Int(.Billing.StatusON))
                sb.Append(DvD)
                sb.Append(Int(.Billing.StatusON2))
                sb.Append(DvD)
                sb.Append(.Billing._SetRx)
                sb.Append(DvD)
                sb.Append(.Billing._SetTx)
                sb.Append(DvD)
                sb.Append(DateToBinary(.ActiveState.DaysToStop2))
                sb.Append(DvD)
                sb.Append(.Billing.DelayedFeeClosedAt)
                sb.Append(DvD)
                sb.Append(DateToBinary(.Autorize.StartDate))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Autorize.StopDate))
                sb.Append(DvD)
                arpbld.Clear()
                If Not IsMikroREMOTE Then
                    ' PPP uptimes follow the same reverse order as the IP/MAC block, so the i-th
                    ' uptime lines up with the i-th entry there. "*" goes between values but not
                    ' after the last one. Three entries give "u2*u1*u0".
                    For iz As Integer = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                        arpbld.Append(DateToBinary(.Autorize.IP_MAC(iz).PPP_Uptime))
                        If iz <> 0 Then arpbld.Append("*"c)
                    Next
                    sb.Append(arpbld)
                End If
                ' This DvD is written in both modes, so the field stays in place even when the
                ' remote branch adds nothing.
                sb.Append(DvD)
                arpbld.Clear()
                sb.Append(.Billing.PaysInCurMonth)
                sb.Append(DvD)
                ' Payments are written from last to first. The Count check skips an index if the
                ' list has shrunk since the loop started, instead of throwing. Each payment has
                ' its own Try, so one bad item is logged and skipped and the rest are still
                ' written.
                For iz = USR.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Try
                        If USR.Billing.ScheduledPaying.Count > iz Then
                            Dim sr = USR.Billing.ScheduledPaying(iz)
                            If Not IsNothing(sr) Then
                                ' The empty Then branch drops one kind of payment: a system
                                ' payment created by DailyFinancialBlock whose DstGUID is the
                                ' NullTarif GUID. Every other non-null payment is written.
                                If sr.IsSystemPayment AndAlso sr.SystemPayInitializer = User.BillingInfo.ScheduledPayingInfo.SystemPaymentInitializer.DailyFinancialBlock AndAlso sr.DstGUID = Core_Base.NullTarif.GUID Then
                                Else
                                    ' Fifteen values are joined with "*" and each payment ends
                                    ' with "^". The period type is written as its integer value,
                                    ' and flags go through Int.
                                    arpbld.Append(DateToBinary(sr.PayDate) & "*" & sr.PaySize & "*" & sr.Comment & "*" & sr.GUID & "*" & CType(sr.PeriodType, Integer) & "*" & Int(sr.IsSystemPayment) & "*" & sr.DstGUID & "*" & sr.PrevGUID & "*" & sr.SystemPayInitializer & "*" & sr.SystemPayAction & "*" & Int(sr.Part) & "*" & Int(sr.Changed) & "*" & Int(sr.ThisIsPersonalFee) & "*" & sr.PlannedPaySize & "*" & Int(sr.Locked) & "^")
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                sb.Append(arpbld)
                sb.Append(DvD)
                arpbld.Clear()
                sb.Append(Int(.Billing.DelayedFeeAlreadyPayed))
                sb.Append(DvD)
                ' Each TimeBillingData entry gets a trailing "/\". An exception on one entry is
                ' logged and only that entry is lost.
                For iz = 0 To .Billing.TimeBilling.TimeBillingData.Length - 1
                    Try
                        Dim str = .Billing.TimeBilling.TimeBillingData(iz)
                        arpbld.Append(str & "/\")
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                ' The joined time-billing text is passed through GenerateBASE64_2 before it goes
                ' into the record. A reader has to reverse that step before splitting on "/\".
                sb.Append(Core_Base.GenerateBASE64_2(arpbld.ToString))
                sb.Append(DvD)
                arpbld.Clear()
                sb.Append(DateToBinary(.Billing.LastFeeWriteOff))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.PassportScanID)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Address2ScanID)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Name)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.SecondName)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.ThirdName)
                sb.Append(DvD)
                ' The user's file list becomes a single field through Core_Base.GetFilesStr.
                sb.Append(Core_Base.GetFilesStr(.PersonalInfo.UserFiles))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.PassportVidan)
                sb.Append(DvD)
                sb.Append(DateToBinary(.PersonalInfo.PassportDate))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.PassportCode)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.PassportSeria)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.PassportNumber)
                sb.Append(DvD)
                sb.Append(Int(.Billing.PersonalFeePlaneDisable))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.PersonalFeeDisableTime))
                sb.Append(DvD)
                sb.Append(Int(.Billing.PersonalCreditPlaneDisable))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.PersonalCreditDisableTime))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.LastCashAdd))
                sb.Append(DvD)
                ' The value is recomputed only when NeedToUpdateRecomendations is set or the
                ' cached array is empty. The result is stored back into PrevGetTurboAndPromisePay
                ' and joined with "*". When SafeAction is set, GetTurboAndPromisePay is never
                ' called: the cached array is written as it is (empty before a first computation).
                ' The console reads from this field what a client may start (its menus' promised
                ' payment, turbo and reservation checks).
                If Not SafeAction Then
                    If .Billing.NeedToUpdateRecomendations Or .Billing.PrevGetTurboAndPromisePay.Length = 0 Then .Billing.PrevGetTurboAndPromisePay = Core_Base.GetTurboAndPromisePay(USR, True, False, False)
                End If
                ' Join of an empty array gives "", so before the first computation this field is
                ' empty. Otherwise the values are separated by "*".
                sb.Append(Join(.Billing.PrevGetTurboAndPromisePay, "*"))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.WebAuthStarted))
                sb.Append(DvD)
                sb.Append(Int(.ActiveState.WebAutorized))
                sb.Append(DvD)
                sb.Append(.ActiveState.StatusGUID)
                sb.Append(DvD)
                sb.Append(Int(.Autorize.DialIn))
                sb.Append(DvD)
                sb.Append(.Autorize.DialInName)
                sb.Append(DvD)
                sb.Append(.DayTrafLimits.BonusDayTrafRx)
                sb.Append(DvD)
                sb.Append(.DayTrafLimits.BonusDayTrafTx)
                sb.Append(DvD)
                sb.Append(.MonthTrafLimits.BonusMonthTrafRx)
                sb.Append(DvD)
                sb.Append(.MonthTrafLimits.BonusMonthTrafTx)
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.StopedDate))
                sb.Append(DvD)
                sb.Append(Int(.Autorize.Enabled))
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.ChangeTarifDate))
                sb.Append(DvD)
                sb.Append(Int(.Billing.BlockedWithNoMoney))
                sb.Append(DvD)
                sb.Append(Int(.Billing.PersonalFeeWithServices))
                sb.Append(DvD)
                sb.Append(CType(.Billing.BlockReason, Integer))
                sb.Append(DvD)
                sb.Append(.Billing.RecomendedPay)
                sb.Append(DvD)
                sb.Append(.Billing.SmotreshkaUserID)
                sb.Append(DvD)
                sb.Append(.Billing.SmotreshkaLogin)
                sb.Append(DvD)
                sb.Append(.Billing.SmotreshkaPass)
                sb.Append(DvD)
                sb.Append(.Billing.OmegaTVUserID)
                sb.Append(DvD)
                sb.Append(.Billing.OmegaTVactivationCode)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.LS)
                sb.Append(DvD)
                sb.Append(.Billing.TV24hUserID)
                sb.Append(DvD)
                sb.Append(.Billing.TV24hLogin)
                sb.Append(DvD)
                sb.Append(Int(.Billing.UserWithoutDelayedFee))
                sb.Append(DvD)
                sb.Append(.Billing.TrinitY_UserID)
                sb.Append(DvD)
                ' Numeric indices of the user, group, tariff and previous tariff follow here. They
                ' sit next to the GUIDs written earlier in the record.
                sb.Append(.Ind)
                sb.Append(DvD)
                sb.Append(.Billing.Group.Ind)
                sb.Append(DvD)
                sb.Append(.Billing.Tarif.Ind)
                sb.Append(DvD)
                sb.Append(.Billing.PrevTarif.Ind)
                sb.Append(DvD)
                sb.Append(.Autorize.ShortGUID2)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.LegalAddress)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.MailingAddress)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.BillingAddress)
                sb.Append(DvD)
                sb.Append(.Autorize.InterfaseName)
                sb.Append(DvD)
                sb.Append(.Billing.DelayedFeeGUID)
                sb.Append(DvD)
                sb.Append(.Billing.PaymentMinutes)
                sb.Append(DvD)
                sb.Append(Int(.Autorize.HotSpot))
                sb.Append(DvD)
                ' CreationDate is written a second time here; the earlier billing position holds
                ' the same value. Both positions must be kept.
                sb.Append(DateToBinary(.Billing.CreationDate))
                sb.Append(DvD)
                ' Any DvD inside the two Inform texts is replaced with "`", so free text cannot
                ' split the record. A reader gets "`" back in its place.
                sb.Append(.PersonalInfo.Inform.Replace(DvD, "`"))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Inform2.Replace(DvD, "`"))
                sb.Append(DvD)
                ' ReservationChangeTime appears here and again later in the record. Both positions
                ' are filled with the same value.
                sb.Append(DateToBinary(.Billing.ReservationChangeTime))
                sb.Append(DvD)
                sb.Append(.Billing.WAN_Interface)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.Company)
                sb.Append(DvD)
                sb.Append(DateToBinary(.Billing.ArchivedDate))
                sb.Append(DvD)
                sb.Append(Int(.Billing.PayWithAdminsChangeTarif))
                sb.Append(DvD)
                sb.Append(.Billing.SpentMoney)
                sb.Append(DvD)
                ' Seven fixed positions are read from AddressComponents, so the array needs at
                ' least seven elements. With fewer, the indexing throws and the whole record
                ' becomes "".
                sb.Append(.PersonalInfo.AddressComponents(0))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponents(1))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponents(2))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponents(3))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponents(4))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponents(5))
                sb.Append(DvD)
                ' No DvD follows this component. The separator is appended after the custom-field
                ' loop, just before that block.
                sb.Append(.PersonalInfo.AddressComponents(6))
                arpbld.Clear()
                ' The custom-field loop has its own Try. If one field throws, the error is logged
                ' and whatever was built up to that point is still appended as the field.
                Try
                    ' Custom fields are written from last to first, each as FieldGUID*value
                    ' followed by "/\". Continue For drops a field entirely, GUID included, rather
                    ' than writing an empty value.
                    For iz As Integer = .PersonalInfo.Fields.Count - 1 To 0 Step -1
                        Dim sr = .PersonalInfo.Fields(iz)
                        Dim fldinfo As String = ""
                        ' Speed and Traffic fields hold live counters. In remote mode they get no
                        ' entry at all.
                        If sr.FieldType = FieldTypeInfo.Speed Then
                            If IsMikroREMOTE Then Continue For
                            With sr.SpeedField
                                ' Speed values are separated by "||": the two dates go through
                                ' DateToBinary, and the traffic and current rates are written as
                                ' they are.
                                fldinfo = DateToBinary(.RxDate) & "||" & DateToBinary(.TxDate) & "||" & .RxTraf & "||" & .TxTraf & "||" & .CurRx & "||" & .CurTx
                            End With
                        ElseIf sr.FieldType = FieldTypeInfo.Traffic Then
                            If IsMikroREMOTE Then Continue For
                            With sr.TrafField
                                fldinfo = .CurDayTraffic & "||" & .CurDayTrafficOut & "||" & .CurMonthTraffic & "||" & .CurMonthTrafficOut & "||" & .Traffic & "||" & .TrafficOut
                            End With
                        ElseIf sr.FieldType = FieldTypeInfo.DateValue Then
                            ' A DateValue field whose value is not a valid date is dropped rather
                            ' than written empty.
                            If IsDate(sr.FieldValue) Then
                                fldinfo = DateToBinary(sr.FieldValue)
                            Else
                                Continue For
                            End If
                        ElseIf sr.FieldType = FieldTypeInfo.Master Then
                            ' A Master value must be an array. Its items are joined with "||" and
                            ' Date items go through DateToBinary. For example, {"a", a date, 3}
                            ' gives "a||<binary date>||3". A non-array value drops the field.
                            If IsArray(sr.FieldValue) Then
                                For io As Integer = 0 To sr.FieldValue.Length - 1
                                    Dim uu = sr.FieldValue(io)
                                    If io > 0 Then fldinfo &= "||"
                                    If TypeOf (uu) Is Date Then
                                        fldinfo &= DateToBinary(sr.FieldValue(io))
                                    Else
                                        fldinfo &= sr.FieldValue(io)
                                    End If
                                Next
                            Else
                                Continue For
                            End If
                        ElseIf sr.FieldType = FieldTypeInfo.File Or sr.FieldType = FieldTypeInfo.Stock Then
                            ' File and Stock fields are joined the same way. A non-array value is
                            ' not dropped here: the field is written with an empty value after its
                            ' GUID.
                            If IsArray(sr.FieldValue) Then
                                For io As Integer = 0 To sr.FieldValue.Length - 1
                                    Dim uu = sr.FieldValue(io)
                                    If io > 0 Then fldinfo &= "||"
                                    If TypeOf (uu) Is Date Then
                                        fldinfo &= DateToBinary(sr.FieldValue(io))
                                    Else
                                        fldinfo &= sr.FieldValue(io)
                                    End If
                                Next
                            End If
                        Else
                            ' Every other field type is written through CStr as a single value.
                            fldinfo = CStr(sr.FieldValue)
                        End If
                        arpbld.Append(sr.FieldGUID & "*" & fldinfo & "/\")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                ' This DvD ends the last address component. The custom-field block follows, then
                ' its own DvD.
                sb.Append(DvD)
                sb.Append(arpbld)
                arpbld.Clear()
                sb.Append(DvD)
                sb.Append(.PersonalInfo.ShortAddress)
                sb.Append(DvD)
                sb.Append(.Billing.UserSideID)
                sb.Append(DvD)
                sb.Append(.Billing.prevPersonalFee)
                sb.Append(DvD)
                sb.Append(CType(.Billing.prevPersonalFeeAlgoritm, Integer))
                sb.Append(DvD)
                sb.Append(Int(.Billing.prevPersonalFeePlaneDisable))
                sb.Append(DvD)
                sb.Append(Int(.Billing.PersonalFeeAutomaticChanged))
                sb.Append(DvD)
                sb.Append(.Billing.ProstoTV_UserID)
                sb.Append(DvD)
                sb.Append(.Billing.MegogoTV_UserID)
                sb.Append(DvD)
                sb.Append(.Billing.ProstoTV_UserPassword)
                sb.Append(DvD)
                sb.Append(.Billing.MegogoLogin)
                sb.Append(DvD)
                sb.Append(.Billing.MegogoPassword)
                sb.Append(DvD)
                sb.Append(.Billing.PersonalFeeDayOfMonth)
                sb.Append(DvD)
                sb.Append(.PersonalInfo.ContactPerson)
                sb.Append(DvD)
                sb.Append(.Billing.ReservationNextState)
                sb.Append(DvD)
                ' ReservationChangeTime is repeated here. This copy sits between
                ' ReservationNextState and DelayedFeeBlockReason.
                sb.Append(DateToBinary(.Billing.ReservationChangeTime))
                sb.Append(DvD)
                sb.Append(CType(.Billing.DelayedFeeBlockReason, Integer))
                sb.Append(DvD)
                sb.Append(Int(.Billing.DenyWEBaccess))
                sb.Append(DvD)
                ' The last start time is one field. The full start log follows in the next field,
                ' with entries joined by ";" and the trailing ";" trimmed. An empty log gives an
                ' empty field.
                sb.Append(DateToBinary(USR.Billing.FriendlyAccessLastStarted))
                For Each i In USR.Billing.FriendlyAccessStartLog
                    arpbld.Append(CStr(DateToBinary(i)) & ";")
                Next
                sb.Append(DvD)
                sb.Append(arpbld.ToString.TrimEnd(";"c))
                arpbld.Clear()
                sb.Append(DvD)
                ' The friendly-access state is computed once and used twice: for the flag below
                ' and for the seconds-left value.
                Dim friendlyAcc = Core_Base.IsFriendlyAccess(USR)
                sb.Append(Int(friendlyAcc))
                sb.Append(DvD)
                ' The turbo, reservation and promised-pay flags are computed by Core_Base while
                ' the record is built; they are not stored fields of the user.
                sb.Append(Int(Core_Base.IsTurbo(USR, 0)))
                sb.Append(DvD)
                sb.Append(Int(Core_Base.IsReserving(USR, 0)))
                sb.Append(DvD)
                sb.Append(Int(Core_Base.IsPromisedPay(USR, 0, False, False)))
                sb.Append(DvD)
                If Not IsMikroREMOTE Then
                    If friendlyAcc Then
                        ' Seconds left = start time + FriendlyAccessPrevPeriod minutes − now. A
                        ' start at 10:00 with a 30-minute period, read at 10:20, gives 600. If the
                        ' period has already passed while the flag is still true, the value is
                        ' clamped to 0.
                        Dim secLeft As Long = CLng((USR.Billing.FriendlyAccessLastStarted.AddMinutes(USR.Billing.FriendlyAccessPrevPeriod) - Now).TotalSeconds)
                        If secLeft < 0 Then secLeft = 0
                        sb.Append(secLeft)
                    Else
                        sb.Append(0)
                    End If
                End If
                ' This DvD is written in both modes, so the seconds position exists even when
                ' empty.
                sb.Append(DvD)
                sb.Append(USR.Billing.IPTVPORTAL_UserID)
                sb.Append(DvD)
                sb.Append(USR.Billing.Sweet_UserID)
                sb.Append(DvD)
                sb.Append(USR.Billing.IPTVPORTAL_UserLogin)
                sb.Append(DvD)
                sb.Append(USR.Billing.IPTVPORTAL_UserPassword)
                sb.Append(DvD)
                ' The login and password pair written a few dozen fields earlier is repeated at
                ' this position; both copies are filled.
                sb.Append(USR.Billing.MegogoLogin)
                sb.Append(DvD)
                sb.Append(USR.Billing.MegogoPassword)
                sb.Append(DvD)
                ' NumID is the one value taken from the caller rather than from the user. It is
                ' written as it is.
                sb.Append(NumID)
                sb.Append(DvD)
                sb.Append(DateToBinary(USR.MonthTrafLimits.CurMonthStart))
                sb.Append(DvD)
                sb.Append(DateToBinary(USR.DayTrafLimits.CurDayStart))
                sb.Append(DvD)
                sb.Append(Int(USR.Billing.PersonalFeeDisableAtTariffChanged))
                sb.Append(DvD)
                sb.Append(Int(USR.Billing.PersonalCreditDisableAtTariffChanged))
                sb.Append(DvD)
                sb.Append(Int(USR.Billing.OfertaAccepted))
                sb.Append(DvD)
                sb.Append(USR.Billing.MoneyAccount)
                sb.Append(DvD)
                sb.Append(USR.Billing.Wink_UserName)
                sb.Append(DvD)
                sb.Append(USR.Billing.Wink_OTTcode)
                sb.Append(DvD)
                sb.Append(USR.PersonalInfo.VAT)
                sb.Append(DvD)
                sb.Append(Int(USR.PersonalInfo.UseBaseVAT))
                sb.Append(DvD)
                sb.Append(USR.PersonalInfo.ZIP_CODE)
                sb.Append(DvD)
                sb.Append(Int(USR.Billing.NoBalanceThisUser))
                sb.Append(DvD)
                sb.Append(Int(USR.Billing.PayWithAdminsChangeTarif2))
                sb.Append(DvD)
                sb.Append(Int(USR.Billing.SendToTelegram))
                sb.Append(DvD)
                sb.Append(DateToBinary(USR.Billing.RemovedDate))
                sb.Append(DvD)
                sb.Append(USR.Billing.DelayedPayPrevSize)
                sb.Append(DvD)
                ' UseTimeBilling, Priority and UserWithoutAutoWebEnter are appended directly, not
                ' through Int, so their text is whatever their own type produces.
                sb.Append(USR.Billing.UseTimeBilling)
                sb.Append(DvD)
                sb.Append(USR.Billing.Priority)
                sb.Append(DvD)
                sb.Append(DateToBinary(USR.Billing.StartedDate2))
                sb.Append(DvD)
                sb.Append(USR.MonthTrafLimits.MaxMonthTraffic)
                sb.Append(DvD)
                sb.Append(USR.MonthTrafLimits.StepRx)
                sb.Append(DvD)
                sb.Append(USR.MonthTrafLimits.StepTx)
                sb.Append(DvD)
                sb.Append(USR.MonthTrafLimits.StepPriority)
                sb.Append(DvD)
                sb.Append(USR.MonthTrafLimits.MinStepedRx)
                sb.Append(DvD)
                sb.Append(USR.MonthTrafLimits.MinStepedTx)
                sb.Append(DvD)
                sb.Append(USR.MonthTrafLimits.MinStepedPriority)
                sb.Append(DvD)
                sb.Append(Int(USR.MonthTrafLimits.BlockOnZero))
                sb.Append(DvD)
                sb.Append(Int(USR.MonthTrafLimits.TrafLimActive))
                sb.Append(DvD)
                sb.Append(Int(USR.MonthTrafLimits.ResetTrafficOn1stDayInMonth))
                sb.Append(DvD)
                sb.Append(USR.DayTrafLimits.MaxDayTraffic)
                sb.Append(DvD)
                sb.Append(USR.DayTrafLimits.StepRx)
                sb.Append(DvD)
                sb.Append(USR.DayTrafLimits.StepTx)
                sb.Append(DvD)
                sb.Append(USR.DayTrafLimits.StepPriority)
                sb.Append(DvD)
                sb.Append(USR.DayTrafLimits.MinStepedRx)
                sb.Append(DvD)
                sb.Append(USR.DayTrafLimits.MinStepedTx)
                sb.Append(DvD)
                sb.Append(USR.DayTrafLimits.MinStepedPriority)
                sb.Append(DvD)
                sb.Append(Int(USR.DayTrafLimits.BlockOnZero))
                sb.Append(DvD)
                sb.Append(Int(USR.DayTrafLimits.TrafLimActive))
                sb.Append(DvD)
                sb.Append(DateToBinary(USR.Billing.RealDelayedPayPrevStart))
                sb.Append(DvD)
                sb.Append(USR.Billing.UserWithoutAutoWebEnter)
                sb.Append(DvD)
                sb.Append(Int(USR.Billing.OnlySMS))
                sb.Append(DvD)
                ' The string forms of the seven address components follow. This is a second fixed
                ' set of seven positions after the AddressComponents set, with the same
                ' minimum-length need.
                sb.Append(.PersonalInfo.AddressComponentsStr(0))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponentsStr(1))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponentsStr(2))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponentsStr(3))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponentsStr(4))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponentsStr(5))
                sb.Append(DvD)
                sb.Append(.PersonalInfo.AddressComponentsStr(6))
                sb.Append(DvD)
                sb.Append(Int(.Billing.NextTariffAtPayTime))
                sb.Append(DvD)
                ' LastConnected goes through DateToUNIXtime, not DateToBinary like the other
                ' dates. A reader must convert this position differently.
                sb.Append(DateToUNIXtime(.Billing.LastConnected))
                sb.Append(DvD)
                sb.Append(Int(.Billing.Locked))
                sb.Append(DvD)
                sb.Append(Int(.Billing.NoTickets))
                sb.Append(DvD)
                ' DelayedPayStartIn is repeated here; its first copy is among the early billing
                ' fields.
                sb.Append(DateToBinary(.Billing.DelayedPayStartIn))
                sb.Append(DvD)
                ' No DvD follows yet. The last separator is written only after the reservation end
                ' date is computed.
                sb.Append(.Billing.PrevDelayedFeeCost)
                ' The reservation date defaults to Date.MinValue. It changes only when a Reserving
                ' object exists and ReservationStart is not Date.MaxValue; the date is then the
                ' start plus MinReservingDays. A start on the 1st with 7 minimum days gives the
                ' 8th. If AddDays throws, the error is logged and MinValue is kept.
                Dim tempStartDate = Date.MinValue
                If Not IsNothing(USR.Billing.Reserving) Then
                    Try
                        If USR.Billing.ReservationStart <> Date.MaxValue Then tempStartDate = USR.Billing.ReservationStart.AddDays(USR.Billing.Reserving.MinReservingDays)
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
                sb.Append(DvD)
                sb.Append(DateToBinary(tempStartDate))
                ' The record ends with this date and has no trailing DvD.
                Return sb.ToString
            End With
        Catch ex As Exception
            ' Any exception not caught by an inner Try ends up here. It is logged, and the partly
            ' built record is discarded in favor of "".
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
End Class
End Namespace
