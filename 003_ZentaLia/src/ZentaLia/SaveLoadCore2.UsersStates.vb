' Turns one User object into a single string in a fixed field order, separated by dvd, so any
' reader of the string depends on each value's position. Lists are each packed into one slot:
' IP/MAC bindings, services, PPP uptimes, scheduled payments, time-billing rows, custom fields and
' the friendly-access log. These slots are built in one reused StringBuilder and use their own
' inner separators: "/\", "/|\", "*", "^", "||" and ";". Building the string can also refresh the
' user's cached PrevGetTurboAndPromisePay value. The function returns an empty string when
' ExitInitialized is set or when any exception reaches the outer handler.
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Renci.SshNet


Namespace ZentaLia
Partial Class SaveLoadCore2
    ''' <summary>
    ''' NumID is not read from USR; it is written as its own slot in the last block of fields. Every
    ''' slot is always written, even when empty, so that later slots keep their positions.
    ''' </summary>
    Friend Function GetUsersStates(ByVal USR As User, ByVal NumID As Integer) As String
        Try
            ' The early exit gives the same empty result as a failure, so callers cannot tell a
            ' shutdown from an error by the return value.
            If ExitInitialized Then Return ""
            ' IP_Macs is a scratch builder reused for every list slot and is emptied after each
            ' one. Each list must therefore be appended to SS before the builder is cleared.
            Dim IP_Macs As New System.Text.StringBuilder(512)
            With USR
                ' The loop runs from the last binding down to index 0, so bindings are written in
                ' reverse order. For three bindings the order is 2, 1, 0, and each one ends with
                ' "/|\".
                For i = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                    With .Autorize.IP_MAC(i)
                        IP_Macs.Append(.CurRx & "/\" & .CurTx & "/\" & .CurDayTraffic & "/\" & .CurDayTrafficOut & "/\" & .CurMonthTraffic & "/\" & .CurMonthTrafficOut & "/\" & .Traffic & "/\" & .TrafficOut & "/\" & .PPP_IP & "/\")
                        ' Only the binding at index 0 carries the user's main Autorize login and
                        ' password. Every other binding writes its own AdditionalCrendential pair
                        ' in the same two positions, so each binding keeps the same field count.
                        If i = 0 Then IP_Macs.Append(USR.Autorize.Login & "/\" & USR.Autorize.Pass & "/\") Else IP_Macs.Append(.AdditionalCrendential.Login & "/\" & .AdditionalCrendential.Pass & "/\")
                        IP_Macs.Append(._IP & "/\" & .MAC & "/\" & .Comment & "/\" & Int(.IsWhiteIP) & "/\" & .GUID & "/\" & .CallerID & "/\" & DateToBinary(.CreationDate) & "/\" & DateToBinary(.LastActiveTime) & "/\" & .Acc_index & "/|\")
                    End With
                Next
                Dim SS As New System.Text.StringBuilder(3072)
                ' Each value sits at a fixed position after the list of bindings. Two slots are
                ' written empty and still count as positions: the doubled dvd after AutoPromisePay
                ' and the Append("") after Contract. Removing either one would shift every later
                ' field for the reader.
                SS.Append(.Autorize.ShortGUID).Append(dvd).Append(IP_Macs).Append(dvd).Append(.Billing.Money).Append(dvd).Append(Int(.Billing.Connected)).Append(dvd _
  ).Append(.ActiveState.LastActivityFromTikGUID).Append(dvd).Append(DateToBinary(.ActiveState.LastActiveTime)).Append(dvd).Append(.ActiveState.HostName).Append(dvd _
  ).Append(Int(.ActiveState.ConnectedAgent)).Append(dvd).Append(.ActiveState.DaysToStop3).Append(dvd).Append(Int(.Billing.AutoPromisePay)).Append(dvd).Append(dvd _
  ).Append(.Billing.BurstProz).Append(dvd).Append(.Billing.BurstTime).Append(dvd).Append(DateToBinary(.Billing.CreationDate)).Append(dvd).Append(DateToBinary(.Billing.DelayedPayStartIn)).Append(dvd _
  ).Append(DateToBinary(.Billing.FeeDate)).Append(dvd).Append(DateToBinary(.Billing.FeeTime)).Append(dvd).Append(.Billing.Group.GUID).Append(dvd).Append(.Billing.LanFromBallance).Append(dvd _
  ).Append(.Billing.MasterGUID).Append(dvd).Append(.Billing.NextTarif).Append(dvd).Append(DateToBinary(.Billing.NextTarifChangeDate)).Append(dvd).Append(.Billing.PersonalCredit).Append(dvd _
  ).Append(CInt(.Billing.PersonalCreditAlgoritm)).Append(dvd).Append(.Billing.PersonalFee).Append(dvd).Append(CInt(.Billing.PersonalFeeAlgoritm)).Append(dvd).Append(.Billing.PersonalGuarantieedSpeed).Append(dvd _
  ).Append(.Billing.PersonalGuarantieedType).Append(dvd).Append(.Billing._PrevTarifGUID).Append(dvd).Append(DateToBinary(.Billing.ReservationStart)).Append(dvd).Append(.Billing.ReservingParentGUID).Append(dvd _
  ).Append(.Billing.Tarif.GUID).Append(dvd).Append(.Billing.TopRx).Append(dvd).Append(.Billing.TopTx).Append(dvd).Append(.Billing.TurboGUID).Append(dvd).Append(.Billing.TurboLen).Append(dvd _
  ).Append(DateToBinary(.Billing.TurboStartIn)).Append(dvd).Append(Int(.Billing.UsePersonalGuarantieedSpeed)).Append(dvd).Append(Int(.Billing.UsePersonalSpeed)).Append(dvd).Append(.PersonalInfo.Address).Append(dvd _
  ).Append(.PersonalInfo.Address2).Append(dvd).Append(.PersonalInfo.Bank).Append(dvd).Append(.PersonalInfo.BIK).Append(dvd).Append(DateToBinary(.PersonalInfo.BornDate)).Append(dvd).Append(.PersonalInfo.BornIn).Append(dvd _
  ).Append(.PersonalInfo.Comments).Append(dvd).Append(.PersonalInfo.Comments2).Append(dvd).Append(.PersonalInfo.Comments3).Append(dvd).Append(.PersonalInfo.Comments4).Append(dvd).Append(.PersonalInfo.Contract).Append(dvd _
  ).Append("" _
       ).Append(dvd).Append(.PersonalInfo.HomeTel).Append(dvd).Append(.PersonalInfo.ICQ).Append(dvd).Append(.PersonalInfo.INN).Append(dvd).Append(.PersonalInfo.KPP).Append(dvd).Append(.PersonalInfo.KS).Append(dvd).Append(.PersonalInfo.Mail).Append(dvd).Append(.PersonalInfo.MobileTel).Append(dvd _
  ).Append(.PersonalInfo.OGRN).Append(dvd).Append(.PersonalInfo.Passport).Append(dvd).Append(.PersonalInfo.Principal).Append(dvd).Append(.PersonalInfo.RS).Append(dvd).Append(.PersonalInfo.Skype).Append(dvd).Append(.Autorize.Client).Append(dvd _
  ).Append(.Billing.DelayedFeeLen).Append(dvd)

                ' Setting Length to 0 empties the builder but keeps its capacity, so it can be
                ' reused for the services list.
                IP_Macs.Length = 0

                ' Services are also written last to first, with fields joined by "*" and each
                ' record ending in "/\". The two no-money block flags are ORed into one value, so
                ' the string cannot tell which of the two was set.
                For i = .Billing.CurServices.Count - 1 To 0 Step -1
                    With .Billing.CurServices(i)
                        IP_Macs.Append(.DstGUID & "*" & DateToBinary(.LastFeeDate) & "*" & .CurPays & "*" & .PersonalFeeAlgoritm & "*" & .PersonalFee & "*" & Int(.PersonalFeePlaneDisable) & "*" & DateToBinary(.PersonalFeeDisableTime) & "*" & Int(.BlockedWithNoMoney Or .BlockedWithNoMoney2) & "*" & .Tag & "*" & DateToBinary(.StartDate) & "*" & .PlanedState & "*" & DateToBinary(.PlanedDisableDate) & "*" & .StockMultiplier & "*" & Int(.PersonalFeeDisableAtTariffChanged) & "/\")
                    End With
                Next
                ' The services list is its own slot; the status flags, speeds, dates and
                ' DelayedFeeClosedAt that follow each get their own slot.
                SS.Append(IP_Macs).Append(dvd _
  ).Append(Int(.Billing.StatusON)).Append(dvd _
  ).Append(Int(.Billing.StatusON2)).Append(dvd _
  ).Append(.Billing._SetRx).Append(dvd _
  ).Append(.Billing._SetTx).Append(dvd _
  ).Append(DateToBinary(.ActiveState.DaysToStop2)).Append(dvd _
  ).Append(.Billing.DelayedFeeClosedAt).Append(dvd _
  ).Append(DateToBinary(.Autorize.StartDate)).Append(dvd _
  ).Append(DateToBinary(.Autorize.StopDate)).Append(dvd)
                ' Clear has the same effect as the earlier Length = 0 and empties the builder
                ' before the uptime list.
                IP_Macs.Clear()
                ' PPP uptimes are listed in the same reverse order as the bindings, so the n-th
                ' uptime lines up with the n-th binding record written earlier.
                For i = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                    IP_Macs.Append(DateToBinary(.Autorize.IP_MAC(i).PPP_Uptime))
                    ' A separator is added after every entry except index 0, which comes last in a
                    ' descending loop. For two bindings the result is "u1*u0" with no trailing
                    ' "*". With no bindings the slot is empty.
                    If i <> 0 Then IP_Macs.Append("*")
                Next
                SS.Append(IP_Macs).Append(dvd)
                IP_Macs.Clear()
                ' PaysInCurMonth is written as a plain value between two list slots.
                SS.Append(.Billing.PaysInCurMonth).Append(dvd)


                ' Scheduled payments are written in forward order, unlike the earlier lists. Each
                ' record's fields are joined by "*" and each record ends with "^".
                For i = 0 To USR.Billing.ScheduledPaying.Count - 1
                    ' Each payment has its own Try, so one bad entry is logged and skipped while
                    ' the rest are still written.
                    Try
                        Dim m = USR.Billing.ScheduledPaying(i)
                        If Not IsNothing(m) Then
                            ' System payments that trigger a FullBlock and target NullTarif are
                            ' left out of the string entirely.
                            If m.IsSystemPayment AndAlso m.SystemPayInitializer = User.BillingInfo.ScheduledPayingInfo.IntPayInitializerTypeEnum.FullBlock AndAlso m.DstGUID = NullTarif.GUID Then Continue For
                            IP_Macs.Append(DateToBinary(m.PayDate) & "*" & m.PaySize & "*" & m.Comment & "*" & m.GUID & "*" & m.PeriodType & "*" & Int(m.IsSystemPayment) & "*" & m.DstGUID & "*" & m.PrevGUID & "*" & m.SystemPayInitializer & "*" & m.SystemPayAction & "*" & Int(m.Part) & "*" & Int(m.Changed) & "*" & Int(m.ThisIsPersonalFee) & "*" & m.PlannedPaySize & "*" & Int(m.Locked) & "^")
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' The payments slot is appended even when every entry was skipped or the list is
                ' empty, which leaves an empty slot.
                SS.Append(IP_Macs).Append(dvd)
                IP_Macs.Clear()
                ' DelayedFeeAlreadyPayed is converted with Int, like the other Boolean flags in
                ' this string.
                SS.Append(Int(.Billing.DelayedFeeAlreadyPayed)).Append(dvd)

                ' Each time-billing row is followed by "/\". A row that throws is logged and left
                ' out, and the loop goes on to the next row.
                For i = 0 To .Billing.TimeBilling.TimeBillingData.Length - 1
                    Try
                        Dim m As String = .Billing.TimeBilling.TimeBillingData(i)
                        IP_Macs.Append(m & "/\")
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                ' The whole joined time-billing block goes through GenerateBASE64_2 and fills one
                ' slot, rather than being written raw like the other lists.
                SS.Append(GenerateBASE64_2(IP_Macs.ToString)).Append(dvd)
                IP_Macs.Clear()

                ' This block holds the fee write-off date, passport and name fields, the user's
                ' files (through GetFilesStr), and the plan or disable flags and dates for
                ' personal fee and credit.
                SS.Append(DateToBinary(.Billing.LastFeeWriteOff)).Append(dvd _
 ).Append(.PersonalInfo.PassportScanID).Append(dvd _
 ).Append(.PersonalInfo.Address2ScanID).Append(dvd _
 ).Append(.PersonalInfo.Name).Append(dvd _
 ).Append(.PersonalInfo.SecondName).Append(dvd _
 ).Append(.PersonalInfo.ThirdName).Append(dvd _
 ).Append(GetFilesStr(.PersonalInfo.UserFiles)).Append(dvd _
 ).Append(.PersonalInfo.PassportVidan).Append(dvd _
 ).Append(DateToBinary(.PersonalInfo.PassportDate)).Append(dvd _
 ).Append(.PersonalInfo.PassportCode).Append(dvd _
 ).Append(.PersonalInfo.PassportSeria).Append(dvd _
 ).Append(.PersonalInfo.PassportNumber).Append(dvd _
 ).Append(Int(.Billing.PersonalFeePlaneDisable)).Append(dvd _
 ).Append(DateToBinary(.Billing.PersonalFeeDisableTime)).Append(dvd _
 ).Append(Int(.Billing.PersonalCreditPlaneDisable)).Append(dvd _
 ).Append(DateToBinary(.Billing.PersonalCreditDisableTime)).Append(dvd _
 ).Append(DateToBinary(.Billing.LastCashAdd)).Append(dvd)
                ' GetTurboAndPromisePay is called only when NeedToUpdateRecomendations is set or
                ' the cached array is empty. Its result is stored back on USR.Billing, so this
                ' call changes the user object while it is being serialized.
                If .Billing.NeedToUpdateRecomendations Or .Billing.PrevGetTurboAndPromisePay.Length = 0 Then .Billing.PrevGetTurboAndPromisePay = GetTurboAndPromisePay(USR, True, False, False)
                ' The cached array is joined with "*" into one slot. In the Inform and Inform2
                ' fields below, every dvd is replaced with a backtick, so free text cannot add
                ' extra separators and shift later positions.
                SS.Append(Join(.Billing.PrevGetTurboAndPromisePay, "*")).Append(dvd _
  ).Append(DateToBinary(.Billing.WebAuthStarted)).Append(dvd _
  ).Append(Int(.ActiveState.WebAutorized)).Append(dvd _
  ).Append(.ActiveState.StatusGUID).Append(dvd _
  ).Append(Int(.Autorize.DialIn)).Append(dvd _
  ).Append(.Autorize.DialInName).Append(dvd _
  ).Append(.DayTrafLimits.BonusDayTrafRx).Append(dvd _
  ).Append(.DayTrafLimits.BonusDayTrafTx).Append(dvd _
  ).Append(.MonthTrafLimits.BonusMonthTrafRx).Append(dvd _
  ).Append(.MonthTrafLimits.BonusMonthTrafTx).Append(dvd _
  ).Append(DateToBinary(.Billing.StopedDate)).Append(dvd _
  ).Append(Int(.Autorize.Enabled)).Append(dvd _
  ).Append(DateToBinary(.Billing.ChangeTarifDate)).Append(dvd _
  ).Append(Int(.Billing.BlockedWithNoMoney)).Append(dvd _
  ).Append(Int(.Billing.PersonalFeeWithServices)).Append(dvd _
  ).Append(CInt(.Billing.BlockReason)).Append(dvd _
  ).Append(.Billing.RecomendedPay).Append(dvd _
  ).Append(.Billing.SmotreshkaUserID).Append(dvd _
  ).Append(.Billing.SmotreshkaLogin).Append(dvd _
  ).Append(.Billing.SmotreshkaPass).Append(dvd _
  ).Append(.Billing.OmegaTVUserID).Append(dvd _
  ).Append(.Billing.OmegaTVactivationCode).Append(dvd _
  ).Append(.PersonalInfo.LS).Append(dvd _
  ).Append(.Billing.TV24hUserID).Append(dvd _
  ).Append(.Billing.TV24hLogin).Append(dvd _
  ).Append(Int(.Billing.UserWithoutDelayedFee)).Append(dvd _
  ).Append(.Billing.TrinitY_UserID).Append(dvd _
  ).Append(.Ind).Append(dvd _
  ).Append(.Billing.Group.Ind).Append(dvd _
  ).Append(.Billing.Tarif.Ind).Append(dvd _
  ).Append(.Billing.PrevTarif.Ind).Append(dvd _
  ).Append(.Autorize.ShortGUID2).Append(dvd _
  ).Append(.PersonalInfo.LegalAddress).Append(dvd _
  ).Append(.PersonalInfo.MailingAddress).Append(dvd _
  ).Append(.PersonalInfo.BillingAddress).Append(dvd _
  ).Append(.Autorize.InterfaseName).Append(dvd _
  ).Append(.Billing.DelayedFeeGUID).Append(dvd _
  ).Append(.Billing.PaymentMinutes).Append(dvd _
  ).Append(Int(.Autorize.HotSpot)).Append(dvd _
  ).Append(DateToBinary(.Billing.CreationDate)).Append(dvd _
  ).Append(.PersonalInfo.Inform.Replace(dvd, "`")).Append(dvd _
  ).Append(.PersonalInfo.Inform2.Replace(dvd, "`")).Append(dvd _
  ).Append(DateToBinary(.Billing.ReservationChangeTime)).Append(dvd _
  ).Append(.Billing.WAN_Interface).Append(dvd _
  ).Append(.PersonalInfo.Company).Append(dvd _
  ).Append(DateToBinary(.Billing.ArchivedDate)).Append(dvd _
  ).Append(Int(.Billing.PayWithAdminsChangeTarif)).Append(dvd _
  ).Append(.Billing.SpentMoney).Append(dvd _
  ).Append(.PersonalInfo.AddressComponents(0)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponents(1)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponents(2)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponents(3)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponents(4)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponents(5)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponents(6))

                ' The builder is cleared again before the custom-field list.
                IP_Macs.Clear()

                Try
                    ' Custom fields are written last to first as "GUID*value/\", and the value's
                    ' form depends on FieldType. The whole loop sits in one Try: an exception
                    ' stops the loop, but whatever was already appended is still written at the
                    ' next step.
                    For i = .PersonalInfo.Fields.Count - 1 To 0 Step -1
                        With .PersonalInfo.Fields(i)
                            Dim m As String = ""
                            ' Speed fields write six values joined by "||": both dates in
                            ' DateToBinary form, then traffic and current Rx/Tx.
                            If .FieldType = FieldTypeInfo.Speed Then
                                With .SpeedField
                                    m = DateToBinary(.RxDate) & "||" & DateToBinary(.TxDate) & "||" & .RxTraf & "||" & .TxTraf & "||" & .CurRx & "||" & .CurTx
                                End With
                            ElseIf .FieldType = FieldTypeInfo.Traffic Then
                                With .TrafField
                                    m = (.CurDayTraffic & "||" & .CurDayTrafficOut & "||" & .CurMonthTraffic & "||" & .CurMonthTrafficOut & "||" & .Traffic & "||" & .TrafficOut)
                                End With
                            ElseIf .FieldType = FieldTypeInfo.DateValue Then
                                ' A date field whose value does not parse as a date is skipped
                                ' entirely, so its GUID does not appear in the string.
                                If IsDate(.FieldValue) Then
                                    m = DateToBinary(CDate(.FieldValue))
                                Else
                                    Continue For
                                End If
                            ElseIf .FieldType = FieldTypeInfo.Master Then
                                ' Master fields are written only when their value is an array,
                                ' with elements joined by "||". A non-array value skips the field.
                                If IsArray(.FieldValue) Then
                                    For k = 0 To .FieldValue.Length - 1
                                        Dim m2 = .FieldValue(k)
                                        If k > 0 Then m &= "||"
                                        ' Date elements are converted with DateToBinary; any other
                                        ' element is appended through string concatenation.
                                        If TypeOf m2 Is Date Then m &= DateToBinary(CDate(.FieldValue(k))) Else m &= .FieldValue(k)
                                    Next
                                Else
                                    Continue For
                                End If
                            ElseIf Not .FieldType = FieldTypeInfo.File And Not .FieldType = FieldTypeInfo.Stock Then
                                ' Every field type not handled above, except File and Stock,
                                ' writes FieldValue as it is.
                                m = .FieldValue
                            Else
                                ' File and Stock fields use the same array joining, but a
                                ' non-array value does not skip the field. The field is still
                                ' written with an empty value after its GUID.
                                If IsArray(.FieldValue) Then
                                    For k = 0 To .FieldValue.Length - 1
                                        Dim m2 = .FieldValue(k)
                                        If k > 0 Then m &= "||"
                                        If TypeOf m2 Is Date Then m &= DateToBinary(CDate(.FieldValue(k))) Else m &= .FieldValue(k)
                                    Next
                                End If
                            End If
                            IP_Macs.Append(.FieldGUID & "*" & m & "/\")
                        End With
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
                ' The separator comes before the list here, because the AddressComponents(6)
                ' append above ends without a trailing dvd.
                SS.Append(dvd).Append(IP_Macs)
                IP_Macs.Clear()

                ' This block starts with a leading dvd, for the same reason, and ends on
                ' FriendlyAccessLastStarted without a trailing separator.
                SS.Append(dvd _
      ).Append(.PersonalInfo.ShortAddress).Append(dvd _
      ).Append(.Billing.UserSideID).Append(dvd _
      ).Append(.Billing.prevPersonalFee).Append(dvd _
      ).Append(CInt(.Billing.prevPersonalFeeAlgoritm)).Append(dvd _
      ).Append(Int(.Billing.prevPersonalFeePlaneDisable)).Append(dvd _
      ).Append(Int(.Billing.PersonalFeeAutomaticChanged)).Append(dvd _
      ).Append(.Billing.ProstoTV_UserID).Append(dvd _
      ).Append(.Billing.MegogoTV_UserID).Append(dvd _
      ).Append(.Billing.ProstoTV_UserPassword).Append(dvd _
      ).Append(.Billing.MegogoLogin).Append(dvd _
      ).Append(.Billing.MegogoPassword).Append(dvd _
      ).Append(.Billing.PersonalFeeDayOfMonth).Append(dvd _
      ).Append(.PersonalInfo.ContactPerson).Append(dvd _
      ).Append(.Billing.ReservationNextState).Append(dvd _
      ).Append(DateToBinary(.Billing.ReservationChangeTime)).Append(dvd _
      ).Append(CInt(.Billing.DelayedFeeBlockReason)).Append(dvd _
      ).Append(Int(.Billing.DenyWEBaccess)).Append(dvd _
      ).Append(DateToBinary(USR.Billing.FriendlyAccessLastStarted))

                ' Each friendly-access start time is followed by ";". The final ";" is trimmed
                ' below, so two entries become "a;b".
                For Each m In USR.Billing.FriendlyAccessStartLog
                    IP_Macs.Append(DateToBinary(m) & ";")
                Next

                SS.Append(dvd).Append(IP_Macs.ToString.TrimEnd(CChar(";")))
                IP_Macs.Clear()


                ' The friendly-access result is computed once and reused twice: for its flag slot
                ' and to decide whether a remaining time is written.
                Dim izIsFriendly = IsFriendlyAccess(USR)
                ' The friendly, turbo, reserving and promised-pay checks each write one
                ' Int-converted flag, all evaluated at the time of serialization.
                SS.Append(dvd _
                  ).Append(Int(izIsFriendly)).Append(dvd _
                  ).Append(Int(IsTurbo(USR, 0))).Append(dvd _
                  ).Append(Int(IsReserving(USR, 0))).Append(dvd _
                  ).Append(Int(IsPromisedPay(USR, 0, False, False))).Append(dvd _
                  )

                If izIsFriendly Then
                    ' Remaining seconds = (FriendlyAccessLastStarted + FriendlyAccessPrevPeriod
                    ' minutes) − Now, rounded by CLng. For a start at 10:00 with a 30-minute
                    ' period, Now = 10:20 gives 600; Now = 10:40 gives −600, which is raised to 0
                    ' below.
                    Dim Left As Long = CLng(((USR.Billing.FriendlyAccessLastStarted.AddMinutes(USR.Billing.FriendlyAccessPrevPeriod) - Now)).TotalSeconds)
                    If Left < 0 Then Left = 0
                    SS.Append(Left)
                Else
                    ' When friendly access is not active, a 0 is written so the slot still exists
                    ' and later positions do not shift.
                    SS.Append(0)
                End If

                ' This last block holds TV-service credentials, NumID, day and month traffic-limit
                ' settings, and the address component strings. Megogo login and password are
                ' written here a second time, in addition to the block above.
                SS.Append(dvd _
         ).Append(USR.Billing.IPTVPORTAL_UserID).Append(dvd _
         ).Append(USR.Billing.Sweet_UserID).Append(dvd _
         ).Append(USR.Billing.IPTVPORTAL_UserLogin).Append(dvd _
         ).Append(USR.Billing.IPTVPORTAL_UserPassword).Append(dvd _
         ).Append(USR.Billing.MegogoLogin).Append(dvd _
 ).Append(USR.Billing.MegogoPassword).Append(dvd _
  ).Append(NumID).Append(dvd _
  ).Append(DateToBinary(USR.MonthTrafLimits.CurMonthStart)).Append(dvd _
  ).Append(DateToBinary(USR.DayTrafLimits.CurDayStart)).Append(dvd _
  ).Append(Int(USR.Billing.PersonalFeeDisableAtTariffChanged)).Append(dvd _
  ).Append(Int(USR.Billing.PersonalCreditDisableAtTariffChanged)).Append(dvd _
  ).Append(Int(USR.Billing.OfertaAccepted)).Append(dvd _
  ).Append(USR.Billing.MoneyAccount).Append(dvd _
  ).Append(USR.Billing.Wink_UserName).Append(dvd _
  ).Append(USR.Billing.Wink_OTTcode).Append(dvd _
  ).Append(USR.PersonalInfo.VAT).Append(dvd _
  ).Append(Int(USR.PersonalInfo.UseBaseVAT)).Append(dvd _
  ).Append(USR.PersonalInfo.ZIP_CODE).Append(dvd _
  ).Append(Int(USR.Billing.NoBalanceThisUser)).Append(dvd _
  ).Append(Int(USR.Billing.PayWithAdminsChangeTarif2)).Append(dvd _
  ).Append(Int(USR.Billing.SendToTelegram)).Append(dvd _
  ).Append(DateToBinary(USR.Billing.RemovedDate)).Append(dvd _
  ).Append(USR.Billing.DelayedPayPrevSize).Append(dvd _
  ).Append(USR.Billing.UseTimeBilling).Append(dvd _
  ).Append(USR.Billing.Priority).Append(dvd _
  ).Append(DateToBinary(USR.Billing.StartedDate2)).Append(dvd _
  ).Append(USR.MonthTrafLimits.MaxMonthTraffic).Append(dvd _
  ).Append(USR.MonthTrafLimits.StepRx).Append(dvd _
  ).Append(USR.MonthTrafLimits.StepTx).Append(dvd _
  ).Append(USR.MonthTrafLimits.StepPriority).Append(dvd _
  ).Append(USR.MonthTrafLimits.MinStepedRx).Append(dvd _
  ).Append(USR.MonthTrafLimits.MinStepedTx).Append(dvd _
  ).Append(USR.MonthTrafLimits.MinStepedPriority).Append(dvd _
 ).Append(Int(USR.MonthTrafLimits.BlockOnZero)).Append(dvd _
  ).Append(Int(USR.MonthTrafLimits.TrafLimActive)).Append(dvd _
  ).Append(Int(USR.MonthTrafLimits.ResetTrafficOn1stDayInMonth)).Append(dvd _
  ).Append(USR.DayTrafLimits.MaxDayTraffic).Append(dvd _
  ).Append(USR.DayTrafLimits.StepRx).Append(dvd _
  ).Append(USR.DayTrafLimits.StepTx).Append(dvd _
  ).Append(USR.DayTrafLimits.StepPriority).Append(dvd _
  ).Append(USR.DayTrafLimits.MinStepedRx).Append(dvd _
  ).Append(USR.DayTrafLimits.MinStepedTx).Append(dvd _
  ).Append(USR.DayTrafLimits.MinStepedPriority).Append(dvd _
  ).Append(Int(USR.DayTrafLimits.BlockOnZero)).Append(dvd _
  ).Append(Int(USR.DayTrafLimits.TrafLimActive)).Append(dvd _
  ).Append(DateToBinary(USR.Billing.RealDelayedPayPrevStart)).Append(dvd _
  ).Append(USR.Billing.UserWithoutAutoWebEnter).Append(dvd _
  ).Append(Int(USR.Billing.OnlySMS)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponentsStr(0)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponentsStr(1)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponentsStr(2)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponentsStr(3)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponentsStr(4)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponentsStr(5)).Append(dvd _
  ).Append(.PersonalInfo.AddressComponentsStr(6)).Append(dvd _
  ).Append(Int(.Billing.NextTariffAtPayTime)).Append(dvd _
  ).Append(DateToUNIXtime(.Billing.LastConnected))
                ' The final field uses DateToUNIXtime instead of DateToBinary and has no trailing
                ' separator, so the string ends on LastConnected.
                Return SS.ToString
            End With
        Catch ex As Exception
            ' Any exception that escapes the inner handlers is logged and the function falls
            ' through to return an empty string. Callers never receive a partly built result.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


End Class
End Namespace
