' Turns one in-memory subscriber into the text sections of a Core_Base.UsersReturnInfo.
' GetUSRString first builds the two service lists, because their text is placed deep inside
' Billing. It then fills Autorize, Billing, MonthTrafLimits, DayTrafLimits, PersonalInfo and
' TimeBillingData in that order, each from a fresh StringBuilder inside its own Try block. A
' failure in one block is logged and leaves that section partial, and the following sections are
' still built. Building the text also changes the user passed in: while writing Billing it may set
' Billing.ArchivedDate and raise Billing.DelayedPayPrevSize2.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Namespace ZentaLia
Partial Class SaveLoadCore

    ''' <summary>
    ''' Builds the text sections of one subscriber record: Autorize, Billing, MonthTrafLimits,
    ''' DayTrafLimits, PersonalInfo and TimeBillingData. Fields inside a section are separated by
    ''' "||" and read back by position, so every column, even an empty one, must keep its place.
    ''' Adding, removing or reordering a separator shifts every later field. IsAPI swaps seven empty
    ''' Billing columns for live values. NeedCheck drops services whose DstService is Nothing.
    ''' </summary>
    Function GetUSRString(USR As User, IsAPI As Boolean, Optional NeedCheck As Boolean = False) As Core_Base.UsersReturnInfo
        ' Any exception that escapes the inner blocks is logged here, and the function then
        ' returns its default value instead of a partial result.
        Try
            ' USRstring is the working buffer for whichever section is being built. It is replaced
            ' with a new builder at the start of each section block, and its text is copied into
            ' UsrRet right after that block ends. Anything appended between those two points
            ' belongs to the current section.
            Dim USRstring As New Text.StringBuilder
            ' sspp is the column separator for every section except TimeBillingData. Several
            ' values are stripped or escaped elsewhere in this method so that they cannot contain
            ' it.
            Dim sspp As String = "||"
            Dim UsrRet As New Core_Base.UsersReturnInfo
            UsrRet = Nothing
            ' These two builders are filled here, before any section exists, but are used only
            ' later inside Billing. CurentServices goes in after the AutoPromisePay column, and
            ' CurentServices_Rasserochka goes in after BlockReason. Moving this loop after Billing
            ' would leave both columns empty.
            Dim CurentServices As New System.Text.StringBuilder
            Dim CurentServices_Rasserochka As New System.Text.StringBuilder
            ' The loop walks the services by index, and each iteration has its own Try. A service
            ' that throws is logged and skipped while the others are still written. If it throws
            ' partway, any text already appended for it stays in the builder.
            For ss = 0 To USR.Billing.CurServices.Count - 1
                Try
                    Dim DV = USR.Billing.CurServices(ss)
                    ' With NeedCheck set, a service whose target service is missing is left out of
                    ' both service lists.
                    If NeedCheck Then
                        ' DstService is read only when NeedCheck is set, so without NeedCheck a
                        ' service whose target is missing is still written.
                        Dim DV2 = DV.DstService
                        ' GoTo l1 jumps to the label at the very end of the Try body, which ends
                        ' this iteration without appending anything for the service.
                        If IsNothing(DV2) Then GoTo l1
                    End If
                    If Not IsNothing(DV) Then
                        ' PersonalFee is rounded to two places with midpoints going away from
                        ' zero, so 0.125 is written as 0.13.
                        CurentServices.Append(DV.DstGUID & "/*" & Core_Base.DateToBinary(DV.LastFeeDate) & "/*" & DV.PlanedState & "/*" & DV.CurPays & "/*/*" & Core_Base.DateToBinary(DV.StartDate) & "/*" & Math.Round(DV.PersonalFee, 2, MidpointRounding.AwayFromZero) & "/*" & DV.PersonalFeeAlgoritm & "/*" & Int(DV.PersonalFeePlaneDisable) & "/*" & Core_Base.DateToBinary(DV.PersonalFeeDisableTime) & "/*" & Int(DV.BlockedWithNoMoney) & "/*" & Int(DV.MinusOnPrevPay) & "/*" & DV.Tag & "/*" & Int(DV.PersonalFeeDisableAtTariffChanged) & "/*" & DV.StockMultiplier & "/\")
                        ' The installment list holds only services with a non-zero
                        ' PersonalFeeAlgoritm. Its fields are separated by "~" and each record
                        ' ends with "*".
                        If DV.PersonalFeeAlgoritm <> 0 Then CurentServices_Rasserochka.Append(DV.DstGUID & "~" & Math.Round(DV.PersonalFee, 2, MidpointRounding.AwayFromZero) & "~" & DV.PersonalFeeAlgoritm & "~" & Int(DV.PersonalFeePlaneDisable) & "~" & Core_Base.DateToBinary(DV.PersonalFeeDisableTime) & "*")
                    End If
' The target of the NeedCheck skip. It sits inside the Try, so jumping here ends the iteration
' normally and the Catch is not entered.
l1:
                Catch ex As Exception
                    ' The error is only logged. The loop goes on with the next service.
                    Core_Base.ErrorToLog(ex)
                End Try
            Next

            ' The Autorize section starts here. If any step in this block throws, every later
            ' column of Autorize is missing. The text built so far is still stored after the
            ' Catch.
            Try

                ' Setting Length to 0 empties the builder in place. It is already empty at this
                ' point, so this only guarantees a clean start.
                USRstring.Length = 0
                ' Client is the first Autorize column. Unlike Billing, this section has no leading
                ' separator, so Client is field 0 when the text is split on "||".
                USRstring.Append(USR.Autorize.Client)
                USRstring.Append(sspp)
                ' When Date1 is not a valid date the field is left empty, but the separator after
                ' it is still written.
                If IsDate(USR.Autorize.Date1) Then USRstring.Append(Core_Base.DateToBinary(USR.Autorize.Date1))
                USRstring.Append(sspp)

                ' Date2 follows the same rule as Date1. An invalid value leaves the column empty,
                ' but the separator after it is still written.
                If IsDate(USR.Autorize.Date2) Then
                    ' datr is a local copy of the date, so replacing it with Date.MaxValue changes
                    ' only what is written, not USR.Autorize.Date2.
                    Dim datr As Date = USR.Autorize.Date2
                    ' Any year whose decimal form contains 999, such as 9999, is written as
                    ' Date.MaxValue.
                    If datr.Year.ToString.Contains(999) Then datr = Date.MaxValue
                    USRstring.Append(Core_Base.DateToBinary(datr))
                End If

                USRstring.Append(sspp)
                ' Int turns the Enabled flag into a number so the column holds digits rather than
                ' a Boolean word.
                USRstring.Append(Int(USR.Autorize.Enabled))
                USRstring.Append(sspp)

                ' These nine builders hold parallel lists, one value per IP/MAC entry. Position k
                ' in each list describes entry k of the snapshot, and that shared index is what
                ' ties an IP to its MAC, comment, dates and flags.
                Dim IP_string As New System.Text.StringBuilder
                Dim MAC_string As New System.Text.StringBuilder
                Dim Comments_string As New System.Text.StringBuilder
                Dim DTAdded_string As New System.Text.StringBuilder
                Dim ParentIPobj_string As New System.Text.StringBuilder
                Dim LastActive_string As New System.Text.StringBuilder
                Dim GUIDstr As New System.Text.StringBuilder
                Dim IsExplicitIPstring As New System.Text.StringBuilder
                Dim CallerID As New System.Text.StringBuilder

                ' IP_MAC_List is a local copy. Later loops in the Autorize section index into it
                ' rather than into USR.Autorize.IP_MAC.
                Dim IP_MAC_List As New List(Of Settings.IP_MAC_Info)
                ' The IP/MAC list is copied while its lock is held, so the loops below read a
                ' snapshot rather than the shared list.
                SyncLock USR.Autorize.IP_MAC : IP_MAC_List.AddRange(USR.Autorize.IP_MAC) : End SyncLock

                ' Every entry except the last gets a ";" after it. The last entry is added without
                ' one, so each of the nine parallel lists is ";"-joined with no trailing
                ' separator.
                For jj = 0 To IP_MAC_List.Count - 2
                    ' A fresh variable is declared for each entry. The Try below logs a failing
                    ' entry at the reduced logging level given by the extra arguments, and the
                    ' loop carries on with the next entry.
                    Dim IP_MAC_Info As Settings.IP_MAC_Info
                    Try
                        IP_MAC_Info = IP_MAC_List(jj)
                        IP_string.Append(IP_MAC_Info.RealIP & ";")
                        MAC_string.Append(IP_MAC_Info.MAC & ";")
                        ' Creation and last-active dates use the same DateToBinary form as the
                        ' other date columns.
                        DTAdded_string.Append(Core_Base.DateToBinary(IP_MAC_Info.CreationDate) & ";")
                        Comments_string.Append(IP_MAC_Info.Comment & ";")
                        ' Acc_index is written into the list that later becomes the ParentIPobj
                        ' column.
                        ParentIPobj_string.Append(IP_MAC_Info.Acc_index & ";")
                        LastActive_string.Append(Core_Base.DateToBinary(IP_MAC_Info.LastActiveTime) & ";")
                        GUIDstr.Append(IP_MAC_Info.GUID & ";")
                        ' The IsWhiteIP flag is turned into a number and lands in the
                        ' IsExplicitIPstring list.
                        IsExplicitIPstring.Append(Int(IP_MAC_Info.IsWhiteIP) & ";")
                        CallerID.Append(IP_MAC_Info.CallerID & ";")
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", True)
                    End Try

                Next

                ' With an empty IP/MAC list, jjLast is -1 and all nine lists stay empty.
                Dim jjLast = IP_MAC_List.Count - 1
                ' Example with three entries: the loop above writes entries 0 and 1, each followed
                ' by ";", and this block adds entry 2 with nothing after it. The IP column becomes
                ' "ip0;ip1;ip2". With exactly one entry the loop above does nothing, and only this
                ' block runs.
                If jjLast > -1 Then
                    Dim IP_MAC_Info As Settings.IP_MAC_Info
                    Try
                        IP_MAC_Info = IP_MAC_List(jjLast)
                        IP_string.Append(IP_MAC_Info.RealIP)
                        MAC_string.Append(IP_MAC_Info.MAC)
                        DTAdded_string.Append(Core_Base.DateToBinary(IP_MAC_Info.CreationDate))
                        Comments_string.Append(IP_MAC_Info.Comment)
                        ParentIPobj_string.Append(IP_MAC_Info.Acc_index)
                        LastActive_string.Append(Core_Base.DateToBinary(IP_MAC_Info.LastActiveTime))
                        GUIDstr.Append(IP_MAC_Info.GUID)
                        IsExplicitIPstring.Append(Int(IP_MAC_Info.IsWhiteIP))
                        CallerID.Append(IP_MAC_Info.CallerID)
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", True)
                    End Try

                End If
                ' The first of the parallel lists goes in right after Enabled. The MAC list
                ' follows two columns later, with Login between them.
                USRstring.Append(IP_string)
                USRstring.Append(sspp)
                USRstring.Append(USR.Autorize.Login)
                USRstring.Append(sspp)
                USRstring.Append(MAC_string)
                USRstring.Append(sspp)
                ' This empty column and the back-to-back separators below are positional
                ' placeholders. The reader still counts them.
                USRstring.Append("")
                USRstring.Append(sspp)
                ' DialInName is written here and again near the end of the Autorize section.
                USRstring.Append(USR.Autorize.DialInName)
                USRstring.Append(sspp)
                ' PrevIP is followed by three empty columns, one from each of the next three
                ' separators, before InterfaseName.
                USRstring.Append(USR.Autorize.PrevIP)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(USR.Autorize.InterfaseName)
                USRstring.Append(sspp)
                ' LastActiveTraffic is followed by one empty column, formed by the doubled
                ' separator, before LastActiveTime.
                USRstring.Append(USR.ActiveState.LastActiveTraffic)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.ActiveState.LastActiveTime))
                USRstring.Append(sspp)
                ' IgnoreARP_IP is followed by one empty column before ShortGUID.
                USRstring.Append(Int(USR.Autorize.IgnoreARP_IP))
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(USR.Autorize.ShortGUID)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.ActiveState.WebAutorized))
                USRstring.Append(sspp)
                ' Pending messages are joined with "/\".
                USRstring.Append(Join(USR.ActiveState.MSGtoSend.ToArray, "/\"))
                USRstring.Append(sspp)
                ' TIClientGUID is written as it is, with no conversion.
                USRstring.Append(USR.ActiveState.TIClientGUID)
                USRstring.Append(sspp)
                ' The comment list is ";"-joined. A comment that itself contains ";" would add an
                ' extra element to this list when the text is split.
                USRstring.Append(Comments_string)
                USRstring.Append(sspp)

                ' This builder is used for the extra-credential column and then replaced by a new
                ' instance for the PPP column.
                Dim AdditionalLoginsStr As New System.Text.StringBuilder

                ' Starts at index 1, so the first IP/MAC entry never contributes extra
                ' credentials. Login and password are separated by "**", and each pair ends with
                ' "/|\".
                For ix = 1 To IP_MAC_List.Count - 1
                    Try
                        ' Any "|" in the encrypted password is replaced with "#VP#", so it cannot
                        ' form the "||" field separator.
                        AdditionalLoginsStr.Append(IP_MAC_List(ix).AdditionalCrendential.Login & "**" & Crp.Encrypt(IP_MAC_List(ix).AdditionalCrendential.Pass).Replace("|", "#VP#") & "/|\")
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next
                ' With zero or one IP/MAC entries the loop above does not run, so the
                ' additional-logins column is empty.
                USRstring.Append(AdditionalLoginsStr.ToString)
                USRstring.Append(sspp)

                ' A new builder is used for the PPP addresses, because the old one still holds the
                ' credential text that has already been appended.
                AdditionalLoginsStr = New System.Text.StringBuilder
                Dim isx = IP_MAC_List.Count - 1
                ' PPP addresses are joined with "~", with no trailing separator. An entry that
                ' throws is logged and skipped.
                For ix = 0 To isx
                    Try
                        ' Example with entries whose PPP_IP values are a, b and c: isx is 2, so
                        ' "~" is added after a and b only, and the column becomes "a~b~c". With no
                        ' entries isx is -1 and the column is empty.
                        AdditionalLoginsStr.Append(IP_MAC_List(ix).PPP_IP & If(ix < isx, "~", ""))
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next
                USRstring.Append(AdditionalLoginsStr.ToString)
                USRstring.Append(sspp)
                ' This column of the Autorize section holds a Billing value, LastActiveTime2, in
                ' DateToBinary form.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastActiveTime2))
                USRstring.Append(sspp)

                ' The remaining parallel lists follow in this order: ParentIPobj, then Accs, then
                ' the creation dates and last-active dates. Accs is a plain user field placed
                ' between two of the lists.
                USRstring.Append(ParentIPobj_string)
                USRstring.Append(sspp)
                USRstring.Append(USR.Autorize.Accs)
                USRstring.Append(sspp)
                USRstring.Append(DTAdded_string)
                USRstring.Append(sspp)
                USRstring.Append(LastActive_string)
                USRstring.Append(sspp)
                ' "||" is removed from the host name so it cannot split the record.
                USRstring.Append(USR.ActiveState.HostName.Replace(sspp, ""))
                USRstring.Append(sspp)
                ' DetailViewEnabled, HotSpot and Connected are flags written through Int, like the
                ' other Boolean columns.
                USRstring.Append(Int(USR.ActiveState.DetailViewEnabled))
                USRstring.Append(sspp)
                USRstring.Append(USR.Autorize.ShortGUID2)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Autorize.HotSpot))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.Connected))
                USRstring.Append(sspp)
                ' DialInName is written at this position as well as in the earlier column.
                USRstring.Append(USR.Autorize.DialInName)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.ActiveState.SingleMACimport))
                USRstring.Append(sspp)
                ' GUIDs, explicit-IP flags and CallerIDs close the Autorize section. CallerID is
                ' the last column and has no separator after it.
                USRstring.Append(GUIDstr)
                USRstring.Append(sspp)
                USRstring.Append(IsExplicitIPstring.ToString)
                USRstring.Append(sspp)
                USRstring.Append(CallerID.ToString)
            Catch ex As Exception
                ' Only the exception is logged here. The partial Autorize text is still stored on
                ' the next line.
                Core_Base.ErrorToLog(ex)
            End Try

            ' The Autorize section is stored even if the block above threw. In that case it holds
            ' whatever fields were appended before the error.
            UsrRet.Autorize = USRstring.ToString
            Try
                ' Nothing is assigned first and then a new builder. From here on every append goes
                ' to the Billing section.
                USRstring = Nothing
                USRstring = New System.Text.StringBuilder
                ' The Billing section starts with a separator, so its first field is always empty.
                USRstring.Append(sspp)
                ' Money is appended with the default text conversion of its type.
                USRstring.Append(USR.Billing.Money)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.Priority)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.StatusON))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.TopRx)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.TopTx)
                USRstring.Append(sspp)
                ' traf gets one value per IP/MAC entry. The Try wraps the whole loop, so if one
                ' entry throws, the entries after it are left out and the column keeps what was
                ' gathered up to that point.
                Dim traf As New Text.StringBuilder
                Try
                    ' This loop reads USR.Autorize.IP_MAC by index, not the IP_MAC_List snapshot
                    ' taken in the Autorize block. It uses the list's count at this moment.
                    Dim irx = USR.Autorize.IP_MAC.Count - 1
                    For ix = 0 To irx
                        ' Per-entry traffic values are joined with "~". A separator is added only
                        ' once the builder already holds text.
                        traf.Append(If(traf.ToString.Length > 0, "~", "") & USR.Autorize.IP_MAC(ix).Traffic)
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                USRstring.Append(traf.ToString)
                USRstring.Append(sspp)
                ' UseTimeBilling is a flag column. The time-billing data itself goes into the
                ' separate TimeBillingData section at the end.
                USRstring.Append(Int(USR.Billing.UseTimeBilling))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.BurstProz)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.BurstTime)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.SMSFirstSend_ByDays))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.SMSSecondSend_ByDays))
                USRstring.Append(sspp)
                ' The previous and the current connection start times come next, both in
                ' DateToBinary form. The doubled separator after them leaves one empty column
                ' before FeeDate.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.PrevConnectionEstablishedAt))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.ConnectionEstablishedAt))
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.FeeDate))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastSMSWillBeSended))
                USRstring.Append(sspp)
                ' NoSendSMMore is followed by an empty placeholder column and then MTstatusON.
                USRstring.Append(Int(USR.Billing.NoSendSMMore))
                USRstring.Append(sspp)
                ' Empty placeholder column.
                USRstring.Append("")
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.MTstatusON)
                USRstring.Append(sspp)
                ' trafOut follows the same rules as traf: it is "~"-joined in IP/MAC entry order,
                ' and a throw stops the loop with the values gathered so far.
                Dim trafOut As New Text.StringBuilder
                Try
                    Dim irx = USR.Autorize.IP_MAC.Count - 1
                    For ix = 0 To irx
                        trafOut.Append(If(trafOut.ToString.Length > 0, "~", "") & USR.Autorize.IP_MAC(ix).TrafficOut)
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                USRstring.Append(trafOut.ToString)
                USRstring.Append(sspp)
                ' SpentMoney is followed by one empty column before TurboStartIn.
                USRstring.Append(USR.Billing.SpentMoney)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.TurboStartIn))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.SpentMoneyByTrafficAtDay)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.DelayedPayStartIn))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.DelayedPayPrevSize)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.DelayedPayPrevSizeDays)
                USRstring.Append(sspp)
                ' This column is built by string concatenation rather than with a builder. Each
                ' LanFromBallance entry adds a ParentTik*DstInterface pair.
                Dim DelayedLANonNullBallanceInf As String = ""
                ' The loop walks a copy, so its body does not enumerate the live LanFromBallance
                ' list. Entries are written as ParentTik*DstInterface, each ending with "/\".
                Dim ForeachSafeCopy_15 As New List(Of User.BillingInfo.LansAndTiks)
                ForeachSafeCopy_15.AddRange(USR.Billing.LanFromBallance)
                For Each lan In ForeachSafeCopy_15
                    DelayedLANonNullBallanceInf &= lan.ParentTik & "*" & lan.DstInterface & "/\"
                Next
                USRstring.Append(DelayedLANonNullBallanceInf)
                USRstring.Append(sspp)

                ' The amount and day count paid after a delayed fee, then PrevMoney, are written
                ' as they are.
                USRstring.Append(USR.Billing.PayMoneysAfterDelayedFee)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PayDaysAfterDelayedFee)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PrevMoney)
                USRstring.Append(sspp)
                ' The two constant zeros fill fixed columns.
                USRstring.Append(0)
                USRstring.Append(sspp)
                USRstring.Append(0)
                USRstring.Append(sspp)
                ' CurrTarifActivated and NextTarifChangeDate are dates, and NextTarif between them
                ' is written as it is stored. In API mode NextTarif is also resolved to a tariff
                ' name further down.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.CurrTarifActivated))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.NextTarif)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.NextTarifChangeDate))
                USRstring.Append(sspp)
                ' These three flags control tariff changes by an admin and automatic promised
                ' payments. Each becomes a number through Int.
                USRstring.Append(Int(USR.Billing.AdminsTarifChanged))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.PayWithAdminsChangeTarif))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.AutoPromisePay))
                USRstring.Append(sspp)
                ' This places the service list built before the Autorize section. If that loop
                ' skipped every service, this column is empty.
                USRstring.Append(CurentServices)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.DelayedPayPrevStart))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastCashAdd))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastPayInCurMonth))
                USRstring.Append(sspp)
                ' The count of negative-balance days is written here. The day list itself, as
                ' DaysInLastMonthWithNegativeBallance2, comes much later in the section.
                USRstring.Append(USR.Billing.DaysInLastMonthWithNegativeBallance)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.CurrMonthOnNegativeBallance))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.CreationDate))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.MoneyPrevSMSsend)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PaysInCurMonth)
                USRstring.Append(sspp)
                ' FixedMAC, DropStaticMAC and DropDynamicMAC are three consecutive flag columns.
                USRstring.Append(Int(USR.Billing.FixedMAC))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.DropStaticMAC))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.DropDynamicMAC))
                USRstring.Append(sspp)
                ' The previous tariff GUID is read from the underscore field directly.
                USRstring.Append(USR.Billing._PrevTarifGUID)
                USRstring.Append(sspp)
                ' This has a side effect on the user object. An archived tariff with no
                ' ArchivedDate gets the current time stamped on it, and the same value is written
                ' below. For a tariff that is not archived, the converted Nothing date is written
                ' instead.
                If USR.Billing.Tarif.Archive Then If USR.Billing.ArchivedDate = Nothing Then USR.Billing.ArchivedDate = Now()
                USRstring.Append(Core_Base.DateToBinary(If(USR.Billing.Tarif.Archive, USR.Billing.ArchivedDate, Nothing)))
                USRstring.Append(sspp)
                ' MinusOnPrevPay appears twice in Billing: here with its default text conversion
                ' and further down through Int. Both columns are written from the same field.
                USRstring.Append(USR.Billing.MinusOnPrevPay)
                USRstring.Append(sspp)
                ' This builder is cleared and reused near the end of Billing for the
                ' EarlyActivatedServices list.
                Dim UserMikrotikTraffic As New System.Text.StringBuilder
                ' Each router entry has its own Try. A failure after TikGUID has been appended
                ' leaves a partial triple in the column, and the loop then moves on to the next
                ' entry.
                For im = 0 To USR.Billing.UserMikrotikTraffic.Count - 1
                    Try
                        ' Each router entry becomes a TikGUID~Rx~Tx triple, and the list ends with
                        ' a trailing "~".
                        UserMikrotikTraffic.Append(USR.Billing.UserMikrotikTraffic(im).TikGUID & "~")
                        UserMikrotikTraffic.Append(USR.Billing.UserMikrotikTraffic(im).Rx & "~")
                        UserMikrotikTraffic.Append(USR.Billing.UserMikrotikTraffic(im).Tx & "~")
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try

                Next
                USRstring.Append(UserMikrotikTraffic.ToString)
                USRstring.Append(sspp)
                ' The group GUID is written only when the group has a non-empty name. Otherwise 0
                ' is written.
                USRstring.Append(If(USR.Billing.Group.Name.Length > 0, USR.Billing.Group.GUID, 0))
                USRstring.Append(sspp)
                ' PersonalCredit, FeeTime, PersonalFee and MasterGUID follow in that order.
                USRstring.Append(USR.Billing.PersonalCredit)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.FeeTime))
                USRstring.Append(sspp)
                ' PersonalFee is written here without rounding, unlike the per-service
                ' PersonalFee, which is rounded to two places in the service records.
                USRstring.Append(USR.Billing.PersonalFee)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.MasterGUID)
                USRstring.Append(sspp)
                ' BlockedAfterPay is followed by two empty columns before ReservationStart.
                USRstring.Append(Int(USR.Billing.BlockedAfterPay))
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.ReservationStart))
                USRstring.Append(sspp)
                ' The reservation state and its change time sit between the reservation start and
                ' the personal fee and credit algorithm codes.
                USRstring.Append(USR.Billing.ReservationNextState)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.ReservationChangeTime))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PersonalFeeAlgoritm)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PersonalCreditAlgoritm)
                USRstring.Append(sspp)
                ' LastSMSSendAction is followed by one empty column before DelayedFeeLen.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastSMSSendAction))
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.DelayedFeeLen)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.TurboLen)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.MinusOnPrevPay))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.StopedDate))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.UsePersonalGuarantieedSpeed))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PersonalGuarantieedSpeed)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PersonalGuarantieedType)
                USRstring.Append(sspp)
                ' Tarif.GUID is read through the tariff object, so a user whose Tarif is not set
                ' makes this block throw and cuts Billing off here.
                USRstring.Append(USR.Billing.Tarif.GUID)
                USRstring.Append(sspp)
                ' These five GUID columns link the user to turbo, delayed-fee and reservation
                ' records, and each is written as it is stored.
                USRstring.Append(USR.Billing.TurboGUID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.DelayedFeeGUID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.ReservingParentGUID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.NextReservationGUID)
                USRstring.Append(sspp)
                ' No separator follows this field. The separator for the next column is written
                ' after the traffic loop below.
                USRstring.Append(USR.Billing.DelayedTurboPay)

                ' The four builders collect per-entry day and month traffic in one pass over the
                ' entries.
                Dim traf2 As New Text.StringBuilder
                Dim trafOut2 As New Text.StringBuilder
                Dim trafMonth As New Text.StringBuilder
                Dim trafMonthOut As New Text.StringBuilder

                ' Day and month traffic for each IP/MAC entry is gathered into four parallel
                ' "~"-joined lists in the same entry order.
                Try
                    ' Like the earlier traffic loops, this reads the live IP_MAC list. One Try
                    ' covers the whole loop, so a throw stops all four lists at the same entry.
                    Dim irx = USR.Autorize.IP_MAC.Count - 1
                    For ix = 0 To irx
                        Dim DV = USR.Autorize.IP_MAC(ix)
                        traf2.Append(If(traf2.ToString.Length > 0, "~", "") & DV.CurDayTraffic)
                        trafOut2.Append(If(trafOut2.ToString.Length > 0, "~", "") & DV.CurDayTrafficOut)
                        trafMonth.Append(If(trafMonth.ToString.Length > 0, "~", "") & DV.CurMonthTraffic)
                        trafMonthOut.Append(If(trafMonthOut.ToString.Length > 0, "~", "") & DV.CurMonthTrafficOut)
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                ' This separator closes the DelayedTurboPay column, which was appended without one
                ' before the traffic loop.
                USRstring.Append(sspp)
                USRstring.Append(traf2.ToString)
                USRstring.Append(sspp)
                USRstring.Append(trafOut2.ToString)
                USRstring.Append(sspp)
                USRstring.Append(trafMonth.ToString)
                USRstring.Append(sspp)
                USRstring.Append(trafMonthOut.ToString)
                USRstring.Append(sspp)
                ' DaysInLastMonthWithReservation is a count. CurrMonthOnReservation and
                ' LastFeeProcessed follow as binary dates.
                USRstring.Append(USR.Billing.DaysInLastMonthWithReservation)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.CurrMonthOnReservation))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastFeeProcessed))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.FirstSMSConnect))
                USRstring.Append(sspp)
                ' UsePersonalSpeed is followed by one empty column before RemovedDate.
                USRstring.Append(Int(USR.Billing.UsePersonalSpeed))
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.RemovedDate))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PrevDelayedFeeCost)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PayedAfterDelayedFee)
                USRstring.Append(sspp)
                ' MovedOnBlockTarif and NeedToPayAndNoMoney are flag columns, and
                ' PayAfterPromisedPayment follows as a value.
                USRstring.Append(Int(USR.Billing.MovedOnBlockTarif))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.NeedToPayAndNoMoney))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PayAfterPromisedPayment)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.DelayedPayPrevSize2)
                ' The value was already appended above, so this raise shows up only on the next
                ' save. For example, with DelayedPayPrevSize2 = 10 and DelayedPayPrevSize =
                ' 12.125, this save writes 10 and the field becomes 12.13.
                If USR.Billing.DelayedPayPrevSize2 < USR.Billing.DelayedPayPrevSize Then USR.Billing.DelayedPayPrevSize2 = Math.Round(USR.Billing.DelayedPayPrevSize, 2, MidpointRounding.AwayFromZero)
                USRstring.Append(sspp)
                ' DelayedFeeClosedAt is appended with no date conversion, unlike the neighbouring
                ' date columns.
                USRstring.Append(USR.Billing.DelayedFeeClosedAt)
                USRstring.Append(sspp)
                ' DaysToStop3 is always written here. In API mode it is written a second time
                ' inside the API block below.
                USRstring.Append(USR.ActiveState.DaysToStop3)
                USRstring.Append(sspp)
                ' No separator after this date. The one written after the scheduled-payment loop
                ' closes the column.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastDelayedFeeTime))
                ' y holds each scheduled payment in turn. The text is collected here and placed
                ' after the separator that closes the LastDelayedFeeTime column.
                Dim SheduledPayments As New System.Text.StringBuilder
                Dim y As User.BillingInfo.ScheduledPayingInfo
                ' Each scheduled payment has its own Try. A failing entry is logged at the reduced
                ' logging level and the rest are still written.
                For iy = 0 To USR.Billing.ScheduledPaying.Count - 1
                    Try
                        y = USR.Billing.ScheduledPaying(iy)
                        If Not IsNothing(y) Then
                            Dim cv = y
                            If cv.IsSystemPayment = False Or cv.Changed = True Then SheduledPayments.Append(Core_Base.DateToUNIXtime(cv.PayDate) & "**" & cv.PaySize & "**" & cv.Comment & "**" & cv.GUID & "**" & cv.PeriodType & "**" & Int(cv.IsSystemPayment) & "**" & cv.DstGUID & "**" & cv.PrevGUID & "**" & cv.SystemPayInitializer & "**" & cv.SystemPayAction & "**" & Int(cv.Part) & "**" & Int(cv.Changed) & "**" & Int(cv.ThisIsPersonalFee) & "**" & Int(cv.Locked) & "/*\")
                            cv = Nothing
                        End If
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", True)
                    End Try
                Next

                ' This separator closes the LastDelayedFeeTime column, which was appended without
                ' one before the payment loop.
                USRstring.Append(sspp)
                USRstring.Append(SheduledPayments)
                USRstring.Append(sspp)
                ' DelayedFeeAlreadyPayed, StatusGUID and the previous group GUID follow, just
                ' before the seven API columns.
                USRstring.Append(Int(USR.Billing.DelayedFeeAlreadyPayed))
                USRstring.Append(sspp)
                USRstring.Append(USR.ActiveState.StatusGUID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing._PrevGroupGUID)
                USRstring.Append(sspp)
                ' Both branches produce seven columns. In API mode they hold live speeds, set
                ' speeds, the next tariff name, the group name and DaysToStop3. Otherwise seven
                ' empty columns keep the layout identical.
                If IsAPI Then
                    ' The live Rx and Tx rates come from ActiveState. The set rates that follow
                    ' come from Billing.
                    USRstring.Append(USR.ActiveState.CurRx)
                    USRstring.Append(sspp)
                    USRstring.Append(USR.ActiveState.CurTx)
                    USRstring.Append(sspp)
                    USRstring.Append(USR.Billing.SetRx)
                    USRstring.Append(sspp)
                    USRstring.Append(USR.Billing.SetTx)
                    ' If NextTarif matches no tariff, an empty name is written.
                    Dim TrInf = FindIndexCore.FindTarifIndexFromGUID(USR.Billing.NextTarif)
                    USRstring.Append(sspp)
                    USRstring.Append(If(Not IsNothing(TrInf), TrInf.Name, ""))
                    USRstring.Append(sspp)
                    USRstring.Append(USR.Billing.Group.Name)
                    USRstring.Append(sspp)
                    USRstring.Append(USR.ActiveState.DaysToStop3)
                    USRstring.Append(sspp)
                Else
                    ' Seven separators give seven empty columns, the same count as the API branch,
                    ' so every later column keeps the same position in both modes.
                    USRstring.Append(sspp)
                    USRstring.Append(sspp)
                    USRstring.Append(sspp)
                    USRstring.Append(sspp)
                    USRstring.Append(sspp)
                    USRstring.Append(sspp)
                    USRstring.Append(sspp)
                End If
                ' The account password is encrypted, and "|" is replaced with "#VP#" so it cannot
                ' split the record.
                USRstring.Append(Crp.Encrypt(USR.Autorize.Pass).Replace("|", "#VP#"))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.BlockedAfterPay2))
                USRstring.Append(sspp)
                ' StartDate, MinusOnTarifGUID and PrevMyCredit come right after the encrypted
                ' password and the BlockedAfterPay2 flag.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.StartDate))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.MinusOnTarifGUID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PrevMyCredit)
                USRstring.Append(sspp)
                ' Two separate fee write-off dates are kept, LastFeeWriteOff and LastFeeWriteOff2,
                ' each in its own column.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastFeeWriteOff))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastFeeWriteOff2))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.ChangeTariffInitiator)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.StartMeAt1St))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.StartMeAt1StDate))
                USRstring.Append(sspp)
                ' The user ID and login for this service are written as they are stored. The
                ' matching password field is written much later, after PrevChangeTarifDate.
                USRstring.Append(USR.Billing.SmotreshkaUserID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.SmotreshkaLogin)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.PayDateChangedAfterMinus))
                USRstring.Append(sspp)
                ' These four columns hold the plan-disable flags and times for the personal fee
                ' and then for the personal credit.
                USRstring.Append(Int(USR.Billing.PersonalFeePlaneDisable))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.PersonalFeeDisableTime))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.PersonalCreditPlaneDisable))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.PersonalCreditDisableTime))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PaysInPrevMonth)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastPromisePayEnded))
                USRstring.Append(sspp)
                ' The same snapshot pattern and ParentTik*DstInterface/\ format as LanFromBallance
                ' above.
                Dim PrevLANonNullBallanceInf As String = ""
                ' The snapshot is taken with AddRange into a new list, so the concatenation loop
                ' walks a separate list object.
                Dim ForeachSafeCopy_19 As New List(Of User.BillingInfo.LansAndTiks)
                ForeachSafeCopy_19.AddRange(USR.Billing.PrevLanFromBallance)
                For Each lan In ForeachSafeCopy_19
                    PrevLANonNullBallanceInf &= lan.ParentTik & "*" & lan.DstInterface & "/\"
                Next
                USRstring.Append(PrevLANonNullBallanceInf)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.AgentLastConnectionTime))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.WebAuthStarted))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.SyncMacAndIP)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.SyncMacAndIP_Adr)
                USRstring.Append(sspp)
                ' TikGUIDs collects the routers last seen with activity for this user. The list of
                ' Int64 values is copied before the loop, like the LAN lists.
                Dim TikGUIDs As String = ""
                Dim ForeachSafeCopy_21 As New List(Of System.Int64)
                ForeachSafeCopy_21.AddRange(USR.ActiveState.LastActivityTiksGUID)
                For Each TickGUID In ForeachSafeCopy_21
                    TikGUIDs &= TickGUID & "*"
                Next
                ' GUIDs are "*"-joined. TrimEnd removes the trailing "*". An empty list gives an
                ' empty column.
                USRstring.Append(TikGUIDs.TrimEnd("*"))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.ChangeTarifDate))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.BlockedWithNoMoney))
                ' DaysToBlc is one builder reused for several day-list columns. It is cleared or
                ' its Length set to 0 before each new use, so text from one list never leaks into
                ' the next.
                Dim DaysToBlc As New System.Text.StringBuilder
                Try
                    ' Each day is turned into a number by DaysToUNIXtime2018 and followed by ",".
                    ' A throw stops the loop, and the column keeps the days already converted.
                    For Each lst_val_k In USR.Billing.DaysInLastMonthWithNegativeBallance2
                        DaysToBlc.Append(Core_Base.DaysToUNIXtime2018(lst_val_k) & ",")
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                ' This separator closes the BlockedWithNoMoney column, which was appended without
                ' one before the loop.
                USRstring.Append(sspp)
                ' The negative-balance day list is ","-joined, with the trailing comma trimmed.
                USRstring.Append(DaysToBlc.ToString.TrimEnd(","))
                DaysToBlc.Clear()
                USRstring.Append(sspp)
                ' DaysToBlc was cleared just before this, so this column is always empty.
                USRstring.Append(DaysToBlc.ToString.TrimEnd(","))
                DaysToBlc.Clear()
                Try
                    ' The positive-balance day list uses the same conversion and trailing-comma
                    ' trim as the negative one.
                    For Each lst_val_k In USR.Billing.DaysInLastMonthWithPositiveBallance2
                        DaysToBlc.Append(Core_Base.DaysToUNIXtime2018(lst_val_k) & ",")
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                USRstring.Append(sspp)
                USRstring.Append(DaysToBlc.ToString.TrimEnd(","))
                USRstring.Append(sspp)
                ' PersonalFeeWithServices, the real delayed-pay start, the payment minutes and the
                ' previous tariff-change date follow in that order.
                USRstring.Append(Int(USR.Billing.PersonalFeeWithServices))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.RealDelayedPayPrevStart))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PaymentMinutes)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.PrevChangeTarifDate))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.SmotreshkaPass)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.AdrCoords)
                USRstring.Append(sspp)
                ' Each TV service gets an ID, a status flag and a login or activation code column.
                ' Flags go through Int and dates through DateToBinary.
                USRstring.Append(USR.Billing.OmegaTVUserID)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.OmegaTVStatusON))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.OmegaTVactivationCode)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.OmegaTVlastRetrActivationCode))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.TV24hUserID)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.TV24hStatusON))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.TV24hLogin)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.UserWithoutDelayedFee))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.TrinitY_UserID)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                ' SetCreditCashierGUID is appended with no separator after it. The separator
                ' before the EarlyActivatedServices column closes it.
                USRstring.Append(USR.Billing.SetCreditCashierGUID)
                ' The UserMikrotikTraffic builder is reused here for EarlyActivatedServices,
                ' joined with a single "|" and with the trailing one trimmed.
                UserMikrotikTraffic.Clear()
                ' Example: services 5 and 7 give "5|7|" in the builder, and TrimEnd leaves "5|7".
                ' With no early-activated services the column is empty.
                For Each GuidValue In USR.Billing.EarlyActivatedServices
                    UserMikrotikTraffic.Append(GuidValue & "|")
                Next
                USRstring.Append(sspp)
                USRstring.Append(UserMikrotikTraffic.ToString.TrimEnd("|"))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.SMSFirstSend_ByMoney))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.SMSSecondSend_ByMoney))
                USRstring.Append(sspp)
                ' BlockReason is written as it is, and the installment list built before the
                ' Autorize section follows it.
                USRstring.Append(USR.Billing.BlockReason)
                USRstring.Append(sspp)
                USRstring.Append(CurentServices_Rasserochka.ToString)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.HotSpotIP)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.WAN_Interface)
                USRstring.Append(sspp)
                ' NoReadDBmoneyOnStartup is a flag column between the WAN interface and the
                ' playlist URL.
                USRstring.Append(Int(USR.Billing.NoReadDBmoneyOnStartup))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.OmegaTVplaylistURL)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.UserSideID)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastPortPayDate))
                USRstring.Append(sspp)
                ' DaysToBlc is reset before it is reused for reservation starts. A failing entry
                ' stops the loop, and the list keeps what was built up to that point.
                DaysToBlc.Length = 0
                Try
                    For Each lst_val_k In USR.Billing.ReservStartsPerYear
                        DaysToBlc.Append(Core_Base.DaysToUNIXtime2018(lst_val_k) & ",")
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                ' The separator before this list was written after LastPortPayDate, so this column
                ' holds only the reservation days.
                USRstring.Append(DaysToBlc.ToString.TrimEnd(","))
                DaysToBlc.Clear()
                USRstring.Append(sspp)
                ' The three previous personal-fee values, then PersonalFeeAutomaticChanged, are
                ' kept next to each other.
                USRstring.Append(USR.Billing.prevPersonalFee)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.prevPersonalFeeAlgoritm)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.prevPersonalFeePlaneDisable))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.PersonalFeeAutomaticChanged))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.ProstoTV_UserID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.MegogoTV_UserID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.ProstoTV_UserPassword)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.MegogoLogin)
                USRstring.Append(sspp)
                ' MegogoPassword is appended with no separator. The separator before the
                ' ProstoUsers list closes it.
                USRstring.Append(USR.Billing.MegogoPassword)
                ' ProstoUsers records are written as ID*Login*Password, each ending with "/\".
                For Each prItms In USR.Billing.ProstoUsers
                    DaysToBlc.Append(prItms.ID & "*" & prItms.Login & "*" & prItms.Password & "/\")
                Next
                ' The ProstoUsers records built into DaysToBlc are placed here, and the builder is
                ' cleared before the playlist uses it.
                USRstring.Append(sspp)
                USRstring.Append(DaysToBlc)
                DaysToBlc.Clear()
                USRstring.Append(sspp)

                For Each prItms In USR.Billing.ProstoPlaylist
                    ' Playlist entries whose URL is 3 characters or shorter are skipped. Each kept
                    ' entry is written as ID**URL followed by "~~".
                    If prItms.URL.Length > 3 Then DaysToBlc.Append(prItms.ID & "**" & prItms.URL & "~~")
                Next
                ' The playlist column is closed by the separator after the builder is cleared.
                USRstring.Append(DaysToBlc.ToString.TrimEnd("*"))

                DaysToBlc.Clear()
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.TelegramUserID)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.TelegramGoodUser))
                USRstring.Append(sspp)
                ' PersonalFeeDayOfMonth is a value. The started and stopped dates that follow are
                ' binary dates.
                USRstring.Append(USR.Billing.PersonalFeeDayOfMonth)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.StartedDate2))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.StopedDate2))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.DenyWEBaccess))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.PersonalFeeDayOfMonthChangeDate))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.StopedByDates))
                USRstring.Append(sspp)
                ' FriendlyAccessLastStarted is appended with no separator. The one written after
                ' the log loop closes it.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.FriendlyAccessLastStarted))

                For Each d In USR.Billing.FriendlyAccessStartLog
                    ' Only log entries within MAX_STAT_DAYS days of now are written. Each
                    ' is followed by ";", and the last ";" is trimmed below.
                    If (Now() - d).TotalDays <= Core_Base.MAX_STAT_DAYS Then DaysToBlc.Append(Core_Base.DateToBinary(d) & ";")
                Next

                USRstring.Append(sspp)
                USRstring.Append(DaysToBlc.ToString.TrimEnd(";"))
                DaysToBlc.Clear()
                USRstring.Append(sspp)
                ' IsFriendlyAccess is computed from the user at the moment of saving, and its
                ' result is written through Int.
                USRstring.Append(Int(Core_Base.IsFriendlyAccess(USR)))
                USRstring.Append(sspp)
                ' LastConnected and LastDisconnected are written as Unix time, not in binary date
                ' form.
                USRstring.Append(Core_Base.DateToUNIXtime(USR.Billing.LastConnected))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToUNIXtime(USR.Billing.LastDisconnected))
                USRstring.Append(sspp)
                ' ReLoginPAPhotspot is appended with no separator. DaysToBlc is then reset for the
                ' IP/pool bindings, and the separator before that column closes this one.
                USRstring.Append(Int(USR.Billing.ReLoginPAPhotspot))
                DaysToBlc.Length = 0
                ' Bindings are walked by index with no Try, so a failing binding lands in the
                ' Catch of the whole Billing block and ends the section.
                For iix = 0 To USR.Billing.IPandPool.Count - 1
                    Dim iipObj = USR.Billing.IPandPool(iix)
                    ' Each IP/pool binding is written as IP_INT~PoolGUID~ParentIPobj and ends with
                    ' "^". The trailing "^" is kept.
                    DaysToBlc.Append(iipObj.IP_INT & "~" & iipObj.PoolGUID & "~" & iipObj.ParentIPobj & "^")
                Next
                USRstring.Append(sspp)
                USRstring.Append(DaysToBlc)
                USRstring.Append(sspp)
                ' The portal user ID, the Sweet user ID, then the portal login and password follow
                ' in that order.
                USRstring.Append(USR.Billing.IPTVPORTAL_UserID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.Sweet_UserID)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.IPTVPORTAL_UserLogin)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.IPTVPORTAL_UserPassword)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.RecomendedPay)
                USRstring.Append(sspp)
                ' These two flags control whether the personal fee and the personal credit are
                ' dropped on a tariff change.
                USRstring.Append(Int(USR.Billing.PersonalFeeDisableAtTariffChanged))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.PersonalCreditDisableAtTariffChanged))

                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PaysCountInCurTariff)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.OfertaAccepted))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.DelayedFeeBlockReason)
                USRstring.Append(sspp)

                ' MoneyAccount and USR.Ind are written here. MoneyBeforeSetAccount follows with no
                ' separator, and the one before the net-activity list closes it.
                USRstring.Append(USR.Billing.MoneyAccount)
                USRstring.Append(sspp)
                USRstring.Append(USR.Ind)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.MoneyBeforeSetAccount)

                ' DaysToBlc is reset before the net-activity days are collected.
                DaysToBlc.Length = 0
                Try
                    ' Days with network activity use the same DaysToUNIXtime2018 conversion and
                    ' "," joining as the balance day lists.
                    For Each lst_val_k In USR.Billing.DaysInLastMonthWithNetActivity
                        DaysToBlc.Append(Core_Base.DaysToUNIXtime2018(lst_val_k) & ",")
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                USRstring.Append(sspp)
                USRstring.Append(DaysToBlc.ToString.TrimEnd(","))
                USRstring.Append(sspp)
                ' The Telegram, Zajzev and Wink columns that follow are plain values or flags.
                USRstring.Append(Int(USR.Billing.SendToTelegram))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.ZajzevUploaded))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.Wink_UserName)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.Wink_OTTcode)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.PaysCountInCurTariff2)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.NoBalanceThisUser))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.PayWithAdminsChangeTarif2))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.NeedToUpdateRecomendations))
                USRstring.Append(sspp)
                ' PrevProcessedDate and the two last-fee sizes come next, then a group of flags.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.PrevProcessedDate))
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.LastFeeSize)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.LastFeeSize2)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.UserWithoutAutoWebEnter))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.OnlySMS))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.NextTariffAtPayTime))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.AfterBlockMonthPaymentNeeded))
                USRstring.Append(sspp)
                ' LastCheckReturnFromBlockTariff is appended with no separator, and the next line
                ' closes its column.
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastCheckReturnFromBlockTariff))

                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.LastPersonalFeeChanged))
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.Billing.PersonalCreditChangedDate))
                USRstring.Append(sspp)
                ' The previous friendly-access period and the last friendly access are written as
                ' they are.
                USRstring.Append(USR.Billing.FriendlyAccessPrevPeriod)
                USRstring.Append(sspp)
                USRstring.Append(USR.Billing.LastFriendlyAccess)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.PrevDalayedFeeOnBlockedState))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.Locked))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.Billing.NoTickets))
                USRstring.Append(sspp)
                ' UserWEBlanguage is the last Billing column and has no separator after it.
                USRstring.Append(USR.Billing.UserWEBlanguage)

                ' Both builders are released after their last use. CurentServices is kept until
                ' the end, where it is released in the TimeBillingData block.
                UserMikrotikTraffic = Nothing
                CurentServices_Rasserochka = Nothing
            Catch ex As Exception
                ' A throw anywhere in this block is logged and cuts Billing off at the point of
                ' failure. The length check below is what reports it.
                Core_Base.ErrorToLog(ex)
            End Try

            ' The Billing text is stored even when the block above threw.
            UsrRet.Billing = USRstring.ToString
            ' A Billing string under 99 characters means the block above stopped early. The stack
            ' trace is logged so the caller can be found.
            If UsrRet.Billing.Length < 99 Then Core_Base.WriteToLog("Null billing string: " & GetStackTrace)
            Try
                USRstring = Nothing
                USRstring = New Text.StringBuilder
                ' The MonthTrafLimits section has no leading separator, unlike Billing. The
                ' doubled separators are empty columns.
                USRstring.Append(USR.MonthTrafLimits.MaxMonthTraffic)
                USRstring.Append(sspp)
                USRstring.Append(USR.MonthTrafLimits.MinStepedPriority)
                USRstring.Append(sspp)
                USRstring.Append(USR.MonthTrafLimits.MinStepedRx)
                USRstring.Append(sspp)
                USRstring.Append(USR.MonthTrafLimits.MinStepedTx)
                USRstring.Append(sspp)
                USRstring.Append(USR.MonthTrafLimits.StepPriority)
                USRstring.Append(sspp)
                USRstring.Append(USR.MonthTrafLimits.StepRx)
                USRstring.Append(sspp)
                USRstring.Append(USR.MonthTrafLimits.StepTx)
                ' StepTx is followed by one empty column, and the doubled separator after
                ' CurMonthStart adds another.
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Core_Base.DateToBinary(USR.MonthTrafLimits.CurMonthStart))
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.MonthTrafLimits.ResetTrafficOn1stDayInMonth))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.MonthTrafLimits.BlockOnZero))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.MonthTrafLimits.TrafLimActive))
                USRstring.Append(sspp)
                USRstring.Append(USR.MonthTrafLimits.BonusMonthTrafRx)
                USRstring.Append(sspp)
                ' BonusMonthTrafTx is the last MonthTrafLimits column and has no trailing
                ' separator.
                USRstring.Append(USR.MonthTrafLimits.BonusMonthTrafTx)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            ' This section is stored even if its block threw partway.
            UsrRet.MonthTrafLimits = USRstring.ToString

            Try
                USRstring = Nothing
                USRstring = New Text.StringBuilder
                ' DayTrafLimits uses the same layout as MonthTrafLimits, including the empty
                ' columns at the same places.
                USRstring.Append(USR.DayTrafLimits.MaxDayTraffic)
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.MinStepedPriority)
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.MinStepedRx)
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.MinStepedTx)
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.StepPriority)
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.StepRx)
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.StepTx)
                USRstring.Append(sspp)
                USRstring.Append(sspp)

                USRstring.Append(Core_Base.DateToBinary(USR.DayTrafLimits.CurDayStart))
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                ' At this position the day section holds CurDayMoney and CurDayFeeMoney, where the
                ' month section holds the single ResetTrafficOn1stDayInMonth flag. The day section
                ' therefore has one more column.
                USRstring.Append(USR.DayTrafLimits.CurDayMoney)
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.CurDayFeeMoney)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.DayTrafLimits.BlockOnZero))
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.DayTrafLimits.TrafLimActive))
                USRstring.Append(sspp)
                USRstring.Append(USR.DayTrafLimits.BonusDayTrafRx)
                USRstring.Append(sspp)
                ' BonusDayTrafTx closes DayTrafLimits with no trailing separator.
                USRstring.Append(USR.DayTrafLimits.BonusDayTrafTx)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            UsrRet.DayTrafLimits = USRstring.ToString

            Try
                USRstring = Nothing
                USRstring = New Text.StringBuilder
                ' Most personal fields pass through Crp.Encrypt. Comments, ContractWithoutPreffix,
                ' the scan IDs, the address components, VAT and ZIP_CODE are written unencrypted.
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Address))
                USRstring.Append(sspp)
                ' Comments is followed by one empty column before the encrypted ICQ value.
                USRstring.Append(USR.PersonalInfo.Comments)
                USRstring.Append(sspp)
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.ICQ))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Mail))
                USRstring.Append(sspp)
                ' ContractWithoutPreffix is written in plain text between two encrypted columns.
                USRstring.Append(USR.PersonalInfo.ContractWithoutPreffix)
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Passport))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.MobileTel))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.HomeTel))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.BornIn))
                USRstring.Append(sspp)
                ' The birth date is converted to binary date form first, and that text is then
                ' encrypted.
                USRstring.Append(Crp.Encrypt(Core_Base.DateToBinary(USR.PersonalInfo.BornDate)))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Principal))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Bank))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.RS))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.KS))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.INN))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.KPP))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.BIK))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.OGRN))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Comments2))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Comments3))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Address2))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Skype))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Comments4))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Inform))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Inform2))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Company))
                USRstring.Append(sspp)
                ' The two scan IDs are written in plain text between the encrypted Company and
                ' Name columns.
                USRstring.Append(USR.PersonalInfo.PassportScanID)
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.Address2ScanID)
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.Name))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.SecondName))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.ThirdName))
                USRstring.Append(sspp)
                ' GetFilesStr turns the user's file list into one string, which is written without
                ' Crp.Encrypt.
                USRstring.Append(Core_Base.GetFilesStr(USR.PersonalInfo.UserFiles))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.PassportVidan))
                USRstring.Append(sspp)
                ' PassportDate follows the BornDate pattern: it is converted to binary date text
                ' first, and that text is then encrypted.
                USRstring.Append(Crp.Encrypt(Core_Base.DateToBinary(USR.PersonalInfo.PassportDate)))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.PassportCode))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.PassportSeria))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.PassportNumber))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.LS))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.LegalAddress))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.MailingAddress))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.BillingAddress))
                USRstring.Append(sspp)

                ' Components 0 to 6 are read directly, so AddressComponents needs at least seven
                ' elements. Fewer would throw, and the section would keep only what was built so
                ' far.
                USRstring.Append(USR.PersonalInfo.AddressComponents(0))
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.AddressComponents(1))
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.AddressComponents(2))
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.AddressComponents(3))
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.AddressComponents(4))
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.AddressComponents(5))
                USRstring.Append(sspp)
                ' The seventh component is appended with no separator. The separator before the
                ' custom-field list closes it.
                USRstring.Append(USR.PersonalInfo.AddressComponents(6))

                ' IT collects every custom field as one block of text, which becomes a single
                ' PersonalInfo column.
                Dim IT As New System.Text.StringBuilder
                ' Custom fields are walked from last to first, so the output lists them in reverse
                ' order.
                For nn = USR.PersonalInfo.Fields.Count - 1 To 0 Step -1
                    Try
                        ' val_strv starts empty for each field. A field type that none of the
                        ' branches below matches is therefore still written, with an empty value
                        ' after "~~".
                        Dim iek = USR.PersonalInfo.Fields(nn)
                        Dim val_strv As String = ""
                        ' Text, list, GPS, IP and MAC values are encrypted as they are.
                        If iek.FieldType = Core_Base.FieldTypeInfo.TextValue Or iek.FieldType = Core_Base.FieldTypeInfo.ListValue Or iek.FieldType = Core_Base.FieldTypeInfo.GPS_Coords Or iek.FieldType = Core_Base.FieldTypeInfo.IP_Address Or iek.FieldType = Core_Base.FieldTypeInfo.MAC_Address Then
                            val_strv = Crp.Encrypt(iek.FieldValue)
                        ElseIf iek.FieldType = Core_Base.FieldTypeInfo.NumValue Then
                            val_strv = Crp.Encrypt(iek.FieldValue)
                        ElseIf iek.FieldType = Core_Base.FieldTypeInfo.DateValue Then
                            ' A date field whose value is not a valid date is left out entirely,
                            ' not written empty.
                            If IsDate(iek.FieldValue) Then
                                val_strv = Crp.Encrypt(Core_Base.DateToBinary(iek.FieldValue))
                            Else
                                GoTo l3
                            End If
                        ElseIf iek.FieldType = Core_Base.FieldTypeInfo.Master Then
                            ' For Master fields, array elements are joined with "||" and then
                            ' encrypted. A value that is not an array is left out.
                            If IsArray(iek.FieldValue) Then
                                Dim ftt As New System.Text.StringBuilder
                                For cv = 0 To iek.FieldValue.Length - 1
                                    If cv > 0 Then ftt.Append("||")
                                    ftt.Append(iek.FieldValue(cv))
                                Next
                                val_strv = Crp.Encrypt(ftt.ToString)
                                ftt.Clear()
                                ftt = Nothing
                            Else
                                GoTo l3
                            End If


                        ElseIf iek.FieldType = Core_Base.FieldTypeInfo.FlagValue Then
                            ' Flag values are turned into a number by Int, and that number is
                            ' encrypted.
                            val_strv = Crp.Encrypt(Int(iek.FieldValue))
                        ElseIf iek.FieldType = Core_Base.FieldTypeInfo.Speed Then
                            ' Speed fields are not encrypted. Six values are joined with "||": the
                            ' two dates in binary form, then the two traffic totals and the two
                            ' current rates. The value text therefore contains the column
                            ' separator itself.
                            Dim sp = iek.SpeedField
                            val_strv = Core_Base.DateToBinary(sp.RxDate) & "||" & Core_Base.DateToBinary(sp.TxDate) & "||" & sp.RxTraf & "||" & sp.TxTraf & "||" & sp.CurRx & "||" & sp.CurTx
                        ElseIf iek.FieldType = Core_Base.FieldTypeInfo.Traffic Then
                            ' Traffic fields are written unencrypted as six "||"-joined values:
                            ' day in and out, month in and out, then the totals in and out.
                            Dim sp = iek.TrafField
                            val_strv = sp.CurDayTraffic & "||" & sp.CurDayTrafficOut & "||" & sp.CurMonthTraffic & "||" & sp.CurMonthTrafficOut & "||" & sp.Traffic & "||" & sp.TrafficOut
                        ElseIf iek.FieldType = Core_Base.FieldTypeInfo.File Or iek.FieldType = Core_Base.FieldTypeInfo.Stock Then
                            If IsArray(iek.FieldValue) Then
                                Dim ftt As New System.Text.StringBuilder
                                For cv = 0 To iek.FieldValue.Length - 1
                                    If cv > 0 Then ftt.Append("||")
                                    ftt.Append(iek.FieldValue(cv))
                                Next
                                val_strv = Crp.Encrypt(ftt.ToString)
                                ftt.Clear()
                                ftt = Nothing
                            End If
                        End If
                        ' Each field is written as FieldGUID~~value and ends with "/\". Any "/\"
                        ' inside the value becomes "#SPR#" so the record separator stays unique.
                        IT.Append(iek.FieldGUID & "~~" & val_strv.Replace("/\", "#SPR#") & "/\")
' Target of the GoTo jumps for invalid date values and non-array Master values. It lies inside the
' Try, so the skipped field appends nothing and the loop goes on.
l3:
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next

                ' This separator closes the last address component, and the custom-field block
                ' follows as its own column.
                USRstring.Append(sspp)
                USRstring.Append(IT)
                IT.Clear()
                USRstring.Append(sspp)
                ' ShortAddress and ContactPerson are encrypted. The seven AddressComponentsStr
                ' columns follow them.
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.ShortAddress))
                USRstring.Append(sspp)
                USRstring.Append(Crp.Encrypt(USR.PersonalInfo.ContactPerson))
                ' The seven AddressComponentsStr entries, indices 0 to 6, are each encrypted and
                ' written as their own column.
                For addtC = 0 To 6
                    USRstring.Append(sspp)
                    USRstring.Append(Crp.Encrypt(USR.PersonalInfo.AddressComponentsStr(addtC)))
                Next
                ' VAT, the UseBaseVAT flag and ZIP_CODE close PersonalInfo. ZIP_CODE has no
                ' trailing separator.
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.VAT)
                USRstring.Append(sspp)
                USRstring.Append(Int(USR.PersonalInfo.UseBaseVAT))
                USRstring.Append(sspp)
                USRstring.Append(USR.PersonalInfo.ZIP_CODE)

            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            ' PersonalInfo is stored whether or not its block threw.
            UsrRet.PersonalInfo = USRstring.ToString

            Try
                USRstring = Nothing
                USRstring = New Text.StringBuilder
                ' When TimeBillingData is Nothing, the section is never assigned and keeps its
                ' default.
                If Not IsNothing(USR.Billing.TimeBilling.TimeBillingData) Then
                    For Each tmb In USR.Billing.TimeBilling.TimeBillingData
                        ' TimeBillingData entries are joined with "/\" rather than "||".
                        USRstring.Append(tmb & "/\")
                    Next
                    ' The trailing "/\" is cut off. For example, entries "a" and "b" give "a/\b/\"
                    ' (6 characters), and Mid keeps "a/\b". A single empty entry gives "/\", which
                    ' is under 3 characters and becomes "".
                    If USRstring.ToString.Length < 3 Then
                        UsrRet.TimeBillingData = ""
                    Else
                        ' Mid is 1-based here, so it takes the first Length - 2 characters and
                        ' drops only the final "/\".
                        UsrRet.TimeBillingData = Mid(USRstring.ToString, 1, USRstring.Length - 2)
                    End If
                End If
                ' CurentServices was already placed in Billing. It is released here, after its
                ' last use.
                CurentServices = Nothing
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            ' Sections whose blocks threw still hold the partial text built before the error.
            GetUSRString = UsrRet
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Function

End Class
End Namespace
