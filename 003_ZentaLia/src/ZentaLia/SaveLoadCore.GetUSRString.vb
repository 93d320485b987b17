Imports System.IO
Imports System.Net.Mail
Imports System.Text
Namespace ZentaLia
Partial Class SaveLoadCore


    ''' <summary>
    ''' IsAPI adds live speeds, the next tariff name, the group name and DaysToStop3 to the billing
    ''' string; otherwise those seven slots stay empty and the field count does not change.
    ''' NeedCheck drops current services whose DstService is Nothing. If anything outside the
    ''' section Try blocks fails, the outer Catch logs it and an empty UsersReturnInfo is returned.
    ''' </summary>
    Function GetUSRString(USR As User, IsAPI As Boolean, Optional NeedCheck As Boolean = False) As Core_Base.UsersReturnInfo
        Try


            ' One builder is reused for every section. It is replaced with a new instance before
            ' each section after the first, so no text carries over from one section to the next.
            Dim StrToWr As New StringBuilder
            ' Top-level field separator in every section. A field may be empty, but its delimiter
            ' is still written, which keeps every later field at its fixed index.
            Dim delim As String = "||"

            Dim Rez As New Core_Base.UsersReturnInfo
            'Serv
            Dim SrvStr As New StringBuilder
            Dim IP_PAC As New StringBuilder
            For i As Integer = 0 To USR.Billing.CurServices.Count - 1
                Try


                    ' Each service gets its own Try, so a failure on one service is logged and the
                    ' loop moves on to the next.
                    Dim Sm As CurServiceInfo = USR.Billing.CurServices.Item(i)
                    ' When NeedCheck is set, a service whose DstService is Nothing is left out of
                    ' both SrvStr and IP_PAC.
                    If NeedCheck = True Then
                        Dim DstServ As Settings.CustomServiceInfo = Sm.DstService
                        If IsNothing(DstServ) = True Then
                            Continue For
                        End If
                    End If
                    If Not IsNothing(Sm) Then
                        SrvStr.Append(CStr(Sm.DstGUID) & "/*" & CStr(DateToBinary(Sm.LastFeeDate)) & "/*" & Sm.PlanedState & "/*" & Sm.CurPays & "/*" & "/*" & DateToBinary(Sm.StartDate) & "/*" & Math.Round(Sm.PersonalFee, 2, MidpointRounding.AwayFromZero) & "/*" & CInt(Sm.PersonalFeeAlgoritm) & "/*" & Int(Sm.PersonalFeePlaneDisable) & "/*" & DateToBinary(Sm.PersonalFeeDisableTime) & "/*" & Int(Sm.BlockedWithNoMoney) & "/*" & Int(Sm.MinusOnPrevPay) & "/*" & Sm.Tag & "/*" & Int(Sm.PersonalFeeDisableAtTariffChanged) & "/*" & Sm.StockMultiplier & "/\")
                        ' Only services with a nonzero PersonalFeeAlgoritm go into IP_PAC. Each
                        ' entry there has "~"-separated sub-fields and ends with "*".
                        If CInt(Sm.PersonalFeeAlgoritm) <> 0 Then
                            IP_PAC.Append(CStr(Sm.DstGUID) & "~" & Math.Round(Sm.PersonalFee, 2, MidpointRounding.AwayFromZero) & "~" & CInt(Sm.PersonalFeeAlgoritm) & "~" & Int(Sm.PersonalFeePlaneDisable) & "~" & DateToBinary(Sm.PersonalFeeDisableTime) & "*")
                        End If
                    End If
                Catch ex As Exception
                    ' Logged with the same flag values used by the other per-item handlers in this
                    ' method. Whatever is already in SrvStr stays in place.
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try

            Next
            ' Authorization section. Its field order is fixed by the order of the Append calls
            ' below, so a field added or removed in the middle would move every field after it to
            ' a different index.
            Try


                StrToWr.Length = 0
                StrToWr.Append(USR.Autorize.Client)
                StrToWr.Append(delim)
                ' If Date1 does not pass IsDate, nothing is written and the field stays empty
                ' between its delimiters.
                If IsDate(USR.Autorize.Date1) Then StrToWr.Append(DateToBinary(USR.Autorize.Date1))
                StrToWr.Append(delim)
                If IsDate(USR.Autorize.Date2) Then
                    Dim _DateInBinary As Date = USR.Autorize.Date2
                    ' The year is checked as text. Any year whose digits contain "999", such as
                    ' 9999, is written as Date.MaxValue in place of the stored date. The user
                    ' object itself keeps its value, because only the local copy changes.
                    If _DateInBinary.Year.ToString.Contains(999) Then
                        _DateInBinary = Date.MaxValue
                    End If
                    StrToWr.Append(DateToBinary(_DateInBinary))
                End If
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Autorize.Enabled))
                StrToWr.Append(delim)
                Dim IPsStr As New StringBuilder
                Dim MACStr As New StringBuilder
                Dim DatesStr As New StringBuilder
                Dim CommStr As New StringBuilder
                Dim AccIndexStr As New StringBuilder
                Dim LastactStr As New StringBuilder
                Dim GUIDstr As New StringBuilder
                Dim IsWhiteIP As New StringBuilder
                Dim CallerIDstr As New StringBuilder
                ' A snapshot of IP_MAC is taken under a lock on the list itself. Every column and
                ' the extra fields below are built from this one copy, so they are all built from
                ' the same set of entries.
                Dim IP_MAC_Copy As New List(Of Settings.IP_MAC_Info)
                SyncLock USR.Autorize.IP_MAC
                    IP_MAC_Copy.AddRange(USR.Autorize.IP_MAC)
                End SyncLock
                ' Parallel per-entry columns are built here. Every entry except the last is
                ' followed by ";". The last entry is added on its own without a separator, so
                ' three entries give "a;b;c" with no trailing ";".
                For i As Integer = 0 To IP_MAC_Copy.Count - 2
                    Try
                        Dim cur As Settings.IP_MAC_Info = IP_MAC_Copy.Item(i)
                        IPsStr.Append(cur.RealIP & ";")
                        MACStr.Append(cur.MAC & ";")
                        DatesStr.Append(CStr(DateToBinary(cur.CreationDate)) & ";")
                        CommStr.Append(cur.Comment & ";")
                        AccIndexStr.Append(cur.Acc_index & ";")
                        LastactStr.Append(CStr(DateToBinary(cur.LastActiveTime)) & ";")
                        GUIDstr.Append(cur.GUID & ";")
                        IsWhiteIP.Append(Int(cur.IsWhiteIP) & ";")
                        CallerIDstr.Append(cur.CallerID & ";")
                    Catch ex As Exception
                        ' On an error in one entry, the error is logged and the loop continues
                        ' with the next entry.
                        Core_Base.ErrorToLog(ex, "", True, False, False)
                    End Try
                Next
                ' i2 is the index of the last entry. It is -1 when the list is empty, and in that
                ' case every column stays empty.
                Dim i2 As Integer = IP_MAC_Copy.Count - 1
                If i2 > -1 Then
                    Try
                        Dim cur As Settings.IP_MAC_Info = IP_MAC_Copy.Item(i2)
                        IPsStr.Append(cur.RealIP)
                        MACStr.Append(cur.MAC)
                        DatesStr.Append(DateToBinary(cur.CreationDate))
                        CommStr.Append(cur.Comment)
                        AccIndexStr.Append(cur.Acc_index)
                        LastactStr.Append(DateToBinary(cur.LastActiveTime))
                        GUIDstr.Append(cur.GUID)
                        IsWhiteIP.Append(Int(cur.IsWhiteIP))
                        CallerIDstr.Append(cur.CallerID)
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", True, False, False)
                    End Try
                End If
                ' The columns are spread across different positions in the section: IPs here, then
                ' MACs, comments, account indexes, creation dates, last-active dates, GUIDs,
                ' white-IP flags and caller IDs further down.
                StrToWr.Append(IPsStr)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Autorize.Login)
                StrToWr.Append(delim)
                StrToWr.Append(MACStr)
                StrToWr.Append(delim)
                ' An empty field written between the MAC list and DialInName, so that DialInName
                ' keeps its position.
                StrToWr.Append("")
                StrToWr.Append(delim)
                StrToWr.Append(USR.Autorize.DialInName)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Autorize.PrevIP)
                StrToWr.Append(delim)
                ' These three slots are written empty. Their names survive only in the trailing
                ' comments.
                StrToWr.Append(delim) 'CurState
                StrToWr.Append(delim) 'Rx
                StrToWr.Append(delim) 'Tx
                StrToWr.Append(USR.Autorize.InterfaseName)
                StrToWr.Append(delim)
                StrToWr.Append(USR.ActiveState.LastActiveTraffic)
                StrToWr.Append(delim)
                ' Another slot written empty, between LastActiveTraffic and LastActiveTime.
                StrToWr.Append(delim) 'with dop info
                StrToWr.Append(DateToBinary(USR.ActiveState.LastActiveTime))
                StrToWr.Append(delim)

                StrToWr.Append(Int(USR.Autorize.IgnoreARP_IP))
                StrToWr.Append(delim)
                StrToWr.Append(delim) 'with dop info


                StrToWr.Append(USR.Autorize.ShortGUID)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.ActiveState.WebAutorized))
                StrToWr.Append(delim)
                ' Pending messages are joined with "/\". An empty MSGtoSend gives an empty field.
                StrToWr.Append(Join(USR.ActiveState.MSGtoSend.ToArray, "/\"))
                StrToWr.Append(delim)
                StrToWr.Append(USR.ActiveState.TIClientGUID)
                StrToWr.Append(delim)
                StrToWr.Append(CommStr)
                StrToWr.Append(delim)
                Dim AddDataStr As New StringBuilder
                ' Starts at index 1, so the first IP_MAC entry adds nothing here. Each later entry
                ' adds "login**password/|\". Every "|" in the output of Crp.Encrypt is replaced by
                ' "#VP#", which stops it from forming a "||" with a neighbouring character and
                ' splitting the field.
                For i As Integer = 1 To IP_MAC_Copy.Count - 1
                    Try
                        AddDataStr.Append(IP_MAC_Copy(i).AdditionalCrendential.Login & "**" & Crp.Encrypt(IP_MAC_Copy(i).AdditionalCrendential.Pass, False).Replace("|", "#VP#") & "/|\")
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                StrToWr.Append(AddDataStr.ToString)
                StrToWr.Append(delim)

                AddDataStr = New StringBuilder
                ' PPP addresses of every snapshot entry, joined by "~" with no trailing separator.
                ' For two entries the result is "ip0~ip1".
                Dim PPPcount As Integer = IP_MAC_Copy.Count - 1
                For i As Integer = 0 To PPPcount
                    Try
                        AddDataStr.Append(IP_MAC_Copy(i).PPP_IP & If(i < PPPcount, "~", ""))
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                StrToWr.Append(AddDataStr.ToString)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastActiveTime2))
                StrToWr.Append(delim)
                StrToWr.Append(AccIndexStr)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Autorize.Accs)
                StrToWr.Append(delim)
                StrToWr.Append(DatesStr)
                StrToWr.Append(delim)
                StrToWr.Append(LastactStr)
                StrToWr.Append(delim)
                ' Any "||" inside the host name is removed so that it cannot be read as a field
                ' boundary.
                StrToWr.Append(USR.ActiveState.HostName.Replace(delim, ""))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.ActiveState.DetailViewEnabled))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Autorize.ShortGUID2)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Autorize.HotSpot))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.Connected))
                StrToWr.Append(delim)
                ' DialInName is written a second time at this position, again from the same
                ' property.
                StrToWr.Append(USR.Autorize.DialInName)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.ActiveState.SingleMACimport))
                StrToWr.Append(delim)
                StrToWr.Append(GUIDstr.ToString)
                StrToWr.Append(delim)
                StrToWr.Append(IsWhiteIP.ToString)
                StrToWr.Append(delim)
                ' The authorization string ends here with no trailing delimiter.
                StrToWr.Append(CallerIDstr.ToString)


            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' This is assigned even if the Try block above failed part of the way, so Autorize may
            ' hold a shortened string.
            Rez.Autorize = StrToWr.ToString

            Try
                StrToWr = Nothing
                StrToWr = New StringBuilder
                ' The billing string opens with a delimiter, so the text before the first "||" is
                ' empty and Money is the second piece after a split.
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.Money) '0
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.Priority) '1
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.StatusON)) '2
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TopRx) '3
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TopTx) '4
                StrToWr.Append(delim)

                Dim tmpCurTrafEach As New StringBuilder
                Try
                    ' Reads the live IP_MAC list, not the snapshot. A "~" goes before every value
                    ' except the first, so values 5, 7 give "5~7". An exception ends the loop and
                    ' keeps the values built so far.
                    For i As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                        tmpCurTrafEach.Append(If(tmpCurTrafEach.ToString.Length > 0, "~", "") & USR.Autorize.IP_MAC(i).Traffic)
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                StrToWr.Append(tmpCurTrafEach.ToString) '5
                StrToWr.Append(delim)


                StrToWr.Append(Int(USR.Billing.UseTimeBilling)) '6
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.BurstProz) '7
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.BurstTime) '8
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.SMSFirstSend_ByDays)) '9
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.SMSSecondSend_ByDays)) '10
                StrToWr.Append(delim)
                ' The two connection timestamps are followed by an empty slot before FeeDate.
                StrToWr.Append(DateToBinary(USR.Billing.PrevConnectionEstablishedAt))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.ConnectionEstablishedAt))
                StrToWr.Append(delim)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.FeeDate))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastSMSWillBeSended))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.NoSendSMMore))
                StrToWr.Append(delim)
                ' An empty field kept for position between NoSendSMMore and MTstatusON.
                StrToWr.Append("")
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.MTstatusON)
                StrToWr.Append(delim)
                Dim TrafsOut As New System.Text.StringBuilder
                Try
                    For i As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                        ' Outgoing traffic per IP_MAC entry, in the same order and with the same
                        ' "~" joining as the incoming values above.
                        TrafsOut.Append(If(TrafsOut.ToString.Length > 0, "~", "") & USR.Autorize.IP_MAC(i).TrafficOut)
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                StrToWr.Append(TrafsOut.ToString) '19


                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.SpentMoney)
                StrToWr.Append(delim)
                ' An empty slot. The trailing comment records the property name, but no value is
                ' written.
                StrToWr.Append(delim) 'USR.Billing.CurrMonthOnPositiveBallance
                StrToWr.Append(DateToBinary(USR.Billing.TurboStartIn))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.SpentMoneyByTrafficAtDay)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.DelayedPayStartIn))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DelayedPayPrevSize)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DelayedPayPrevSizeDays)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.LanFromBallance)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PayMoneysAfterDelayedFee)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PayDaysAfterDelayedFee)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PrevMoney) '37
                StrToWr.Append(delim)
                ' Fixed zeros at these two positions. They keep the fields after them in place.
                StrToWr.Append(0) '38
                StrToWr.Append(delim)
                StrToWr.Append(0) '39
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.CurrTarifActivated))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.NextTarif)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.NextTarifChangeDate))
                StrToWr.Append(delim)

                StrToWr.Append(Int(USR.Billing.AdminsTarifChanged))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PayWithAdminsChangeTarif))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.AutoPromisePay))
                StrToWr.Append(delim)
                ' The service records gathered before the authorization section, each ending with
                ' "/\".
                StrToWr.Append(SrvStr) '50
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.DelayedPayPrevStart))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastCashAdd))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastPayInCurMonth)) '55
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DaysInLastMonthWithNegativeBallance) '56
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.CurrMonthOnNegativeBallance)) '57
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.CreationDate)) '58
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.MoneyPrevSMSsend)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PaysInCurMonth)
                StrToWr.Append(delim)

                StrToWr.Append(Int(USR.Billing.FixedMAC))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.DropStaticMAC))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.DropDynamicMAC))
                StrToWr.Append(delim) 'for change and stop
                StrToWr.Append(USR.Billing._PrevTarifGUID)
                StrToWr.Append(delim)
                ' Serializing an archived tariff marks the moment: if ArchivedDate is still the
                ' empty time value, it is set to Now on the user itself. Later calls then write
                ' that same date.
                If USR.Billing.Tarif.Archive Then
                    If USR.Billing.ArchivedDate = #12:00:00 AM# Then USR.Billing.ArchivedDate = Now
                End If
                ' The archive date is written only for an archived tariff. Any other tariff gets
                ' the zero time value, whatever ArchivedDate holds.
                StrToWr.Append(DateToBinary(If(USR.Billing.Tarif.Archive, USR.Billing.ArchivedDate, #12:00:00 AM#)))

                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.MinusOnPrevPay)
                StrToWr.Append(delim)

                Dim TrafSTR As New System.Text.StringBuilder
                ' Each traffic entry adds "TikGUID~Rx~Tx~". Every value is followed by "~",
                ' including the last one. A failure on one entry is logged, and the entries
                ' already added stay.
                For i As Integer = 0 To USR.Billing.UserMikrotikTraffic.Count - 1
                    Try
                        TrafSTR.Append(USR.Billing.UserMikrotikTraffic.Item(i).TikGUID & "~")
                        TrafSTR.Append(USR.Billing.UserMikrotikTraffic.Item(i).Rx & "~")
                        TrafSTR.Append(USR.Billing.UserMikrotikTraffic.Item(i).Tx & "~")
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                StrToWr.Append(TrafSTR.ToString)
                StrToWr.Append(delim)
                ' A group with an empty name is written as "0" in place of its GUID.
                StrToWr.Append(If(USR.Billing.Group.Name.Length > 0, CStr(USR.Billing.Group.GUID), "0"))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PersonalCredit)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.FeeTime))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PersonalFee)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.MasterGUID)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.BlockedAfterPay))
                StrToWr.Append(delim)
                ' Two empty slots in a row, between BlockedAfterPay and ReservationStart.
                StrToWr.Append(delim) '107
                StrToWr.Append(delim) '109
                StrToWr.Append(DateToBinary(USR.Billing.ReservationStart))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.ReservationNextState)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.ReservationChangeTime))
                StrToWr.Append(delim)
                StrToWr.Append(CInt(USR.Billing.PersonalFeeAlgoritm))
                StrToWr.Append(delim)
                StrToWr.Append(CInt(USR.Billing.PersonalCreditAlgoritm))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastSMSSendAction))
                StrToWr.Append(delim)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DelayedFeeLen)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TurboLen)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.MinusOnPrevPay))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.StopedDate))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.UsePersonalGuarantieedSpeed))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PersonalGuarantieedSpeed)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PersonalGuarantieedType)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.Tarif.GUID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TurboGUID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DelayedFeeGUID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.ReservingParentGUID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.NextReservationGUID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DelayedTurboPay)

                Dim CurDayInStr As New StringBuilder
                Dim CurDayInStrOut As New StringBuilder
                Dim CurMonthWithoutLockout As New StringBuilder
                Dim CurMonthWithoutLockoutOut As New StringBuilder
                Try

                    ' The four per-entry traffic counters come from the live IP_MAC list in one
                    ' pass and are joined by "~". If an entry fails part way through, the builders
                    ' may end up with different counts.
                    For i As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                        Dim ii As Settings.IP_MAC_Info = USR.Autorize.IP_MAC(i)
                        CurDayInStr.Append(If(CurDayInStr.ToString.Length > 0, "~", "") & ii.CurDayTraffic)
                        CurDayInStrOut.Append(If(CurDayInStrOut.ToString.Length > 0, "~", "") & ii.CurDayTrafficOut)
                        CurMonthWithoutLockout.Append(If(CurMonthWithoutLockout.ToString.Length > 0, "~", "") & ii.CurMonthTraffic)
                        CurMonthWithoutLockoutOut.Append(If(CurMonthWithoutLockoutOut.ToString.Length > 0, "~", "") & ii.CurMonthTrafficOut)
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' This delimiter also closes the DelayedTurboPay field written just before the
                ' loop.
                StrToWr.Append(delim)
                StrToWr.Append(CurDayInStr.ToString) '118
                StrToWr.Append(delim)
                StrToWr.Append(CurDayInStrOut.ToString)  '119
                StrToWr.Append(delim)
                StrToWr.Append(CurMonthWithoutLockout.ToString)  '120
                StrToWr.Append(delim)
                StrToWr.Append(CurMonthWithoutLockoutOut.ToString) '121
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DaysInLastMonthWithReservation)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.CurrMonthOnReservation))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastFeeProcessed))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.FirstSMSConnect))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.UsePersonalSpeed))
                StrToWr.Append(delim)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.RemovedDate)) '133
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PrevDelayedFeeCost)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PayedAfterDelayedFee)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.MovedOnBlockTarif))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.NeedToPayAndNoMoney))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PayAfterPromisedPayment) '138
                StrToWr.Append(delim)
                ' The current DelayedPayPrevSize2 is written before the check below.
                StrToWr.Append(USR.Billing.DelayedPayPrevSize2)

                ' Raises DelayedPayPrevSize2 to at least DelayedPayPrevSize, rounded to two
                ' places, on the user object. The string above still holds the older value, so the
                ' raised value shows up only in the next serialization. For example, 3 against
                ' 4.567 is written as 3 and stored as 4.57.
                If USR.Billing.DelayedPayPrevSize2 < USR.Billing.DelayedPayPrevSize Then
                    USR.Billing.DelayedPayPrevSize2 = Math.Round(USR.Billing.DelayedPayPrevSize, 2, MidpointRounding.AwayFromZero)
                End If
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.DelayedFeeClosedAt)
                StrToWr.Append(delim)
                StrToWr.Append(USR.ActiveState.DaysToStop3)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastDelayedFeeTime))

                Dim ScheduledPayingStr As New Text.StringBuilder
                For i As Integer = 0 To USR.Billing.ScheduledPaying.Count - 1
                    Try
                        Dim cur As User.BillingInfo.ScheduledPayingInfo = USR.Billing.ScheduledPaying(i)
                        If Not IsNothing(cur) Then
                            With cur
                                If .IsSystemPayment = False Or .Changed = True Then
                                    ScheduledPayingStr.Append(CStr(DateToUNIXtime(.PayDate)) & "**" & CStr(.PaySize) & "**" & .Comment & "**" & CStr(.GUID) & "**" & CStr(.PeriodType) & "**" & Int(.IsSystemPayment) & "**" & .DstGUID & "**" & .PrevGUID & "**" & .SystemPayInitializer & "**" & .SystemPayAction & "**" & Int(.Part) & "**" & Int(.Changed) & "**" & Int(.ThisIsPersonalFee) & "**" & Int(.Locked) & "/*\")
                                End If
                            End With

                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                Next
                StrToWr.Append(delim)
                StrToWr.Append(ScheduledPayingStr)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.DelayedFeeAlreadyPayed))
                StrToWr.Append(delim)
                StrToWr.Append(USR.ActiveState.StatusGUID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing._PrevGroupGUID)
                StrToWr.Append(delim)
                ' The API branch appends seven values, each followed by a delimiter. The other
                ' branch appends seven delimiters on their own. Both branches therefore leave the
                ' fields after them at the same index.
                If IsAPI = True Then
                    StrToWr.Append(USR.ActiveState.CurRx)
                    StrToWr.Append(delim)
                    StrToWr.Append(USR.ActiveState.CurTx)
                    StrToWr.Append(delim)
                    StrToWr.Append(USR.Billing.SetRx)
                    StrToWr.Append(delim)
                    StrToWr.Append(USR.Billing.SetTx)
                    ' The next tariff is looked up by GUID. If it is not found, an empty name is
                    ' written.
                    Dim NextTarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(USR.Billing.NextTarif)
                    StrToWr.Append(delim)
                    StrToWr.Append(If(Not IsNothing(NextTarif), NextTarif.Name, ""))
                    StrToWr.Append(delim)
                    StrToWr.Append(USR.Billing.Group.Name)
                    StrToWr.Append(delim)
                    StrToWr.Append(USR.ActiveState.DaysToStop3)
                    StrToWr.Append(delim)
                Else
                    StrToWr.Append(delim)
                    StrToWr.Append(delim)
                    StrToWr.Append(delim)
                    StrToWr.Append(delim)
                    StrToWr.Append(delim)
                    StrToWr.Append(delim)
                    StrToWr.Append(delim)
                End If
                ' The account password goes through Crp.Encrypt, and "|" is replaced by "#VP#", as
                ' with the extra credentials in the authorization section.
                StrToWr.Append(Crp.Encrypt(USR.Autorize.Pass, False).Replace("|", "#VP#"))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.BlockedAfterPay2))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.StartDate))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.MinusOnTarifGUID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PrevMyCredit)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastFeeWriteOff))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastFeeWriteOff2))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.ChangeTariffInitiator)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.StartMeAt1St))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.StartMeAt1StDate))
                StrToWr.Append(delim)
                ' Account identifiers and credentials for connected services follow from here.
                ' They are written as stored, with no encoding.
                StrToWr.Append(USR.Billing.SmotreshkaUserID)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.SmotreshkaLogin)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PayDateChangedAfterMinus))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PersonalFeePlaneDisable))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.PersonalFeeDisableTime))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PersonalCreditPlaneDisable))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.PersonalCreditDisableTime))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PaysInPrevMonth)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastPromisePayEnded))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PrevLanFromBallance)
                StrToWr.Append(delim)

                StrToWr.Append(DateToBinary(USR.Billing.AgentLastConnectionTime))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.WebAuthStarted))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.SyncMacAndIP)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.SyncMacAndIP_Adr)
                StrToWr.Append(delim)
                StrToWr.Append(USR.ActiveState._LastActivityFromTikGUID)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.ChangeTarifDate))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.BlockedWithNoMoney))
                StrToWr.Append(delim)
                Dim tmpDaysInLastMonthWithNegativeBallance As New StringBuilder
                Try
                    ' Each negative-balance date is turned into a number by DaysToUNIXtime2018 and
                    ' the numbers are joined by commas. TrimEnd removes the last comma, so two
                    ' dates give "n1,n2" and an empty collection gives an empty field.
                    For Each CurDate As Date In USR.Billing.DaysInLastMonthWithNegativeBallance2
                        tmpDaysInLastMonthWithNegativeBallance.Append(CStr(DaysToUNIXtime2018(CurDate)) & ",")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance.ToString.TrimEnd(","))

                tmpDaysInLastMonthWithNegativeBallance.Clear()
                ' The builder was cleared just above, so the field between the negative-balance
                ' days and the positive-balance days is written empty.
                StrToWr.Append(delim)

                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance.ToString.TrimEnd(","))
                tmpDaysInLastMonthWithNegativeBallance.Clear()
                Try
                    ' The same builder is reused to encode the positive-balance days with the same
                    ' comma joining.
                    For Each CurDate As Date In USR.Billing.DaysInLastMonthWithPositiveBallance2
                        tmpDaysInLastMonthWithNegativeBallance.Append(CStr(DaysToUNIXtime2018(CurDate)) & ",")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                StrToWr.Append(delim)
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance.ToString.TrimEnd(","))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PersonalFeeWithServices))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.RealDelayedPayPrevStart))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PaymentMinutes)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.PrevChangeTarifDate))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.SmotreshkaPass)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.AdrCoords)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.OmegaTVUserID)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.OmegaTVStatusON))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.OmegaTVactivationCode)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.OmegaTVlastRetrActivationCode))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TV24hUserID)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.TV24hStatusON))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TV24hLogin)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.UserWithoutDelayedFee))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TrinitY_UserID)
                StrToWr.Append(delim)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.SetCreditCashierGUID)

                TrafSTR.Clear()
                ' TrafSTR is reused for early-activated service IDs. They are joined by "|" and
                ' the trailing "|" is trimmed, so 4 and 9 give "4|9".
                For Each cur As Long In USR.Billing.EarlyActivatedServices
                    TrafSTR.Append(CStr(cur) & "|")
                Next
                StrToWr.Append(delim) '182
                StrToWr.Append(TrafSTR.ToString.TrimEnd("|"))

                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.SMSFirstSend_ByMoney))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.SMSSecondSend_ByMoney))
                StrToWr.Append(delim)
                StrToWr.Append(CInt(USR.Billing.BlockReason))
                StrToWr.Append(delim)
                ' The personal-fee subset of services gathered at the start, each entry ending
                ' with "*".
                StrToWr.Append(IP_PAC.ToString)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.HotSpotIP)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.WAN_Interface)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.NoReadDBmoneyOnStartup))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.OmegaTVplaylistURL)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.UserSideID)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastPortPayDate))
                StrToWr.Append(delim) '200
                ' Clearing by setting Length to zero works the same way as Clear() and empties the
                ' builder before the reservation-start dates.
                tmpDaysInLastMonthWithNegativeBallance.Length = 0
                Try
                    ' Reservation start dates use the same DaysToUNIXtime2018 and comma encoding
                    ' as the balance-day lists.
                    For Each CurDate As Date In USR.Billing.ReservStartsPerYear
                        tmpDaysInLastMonthWithNegativeBallance.Append(CStr(DaysToUNIXtime2018(CurDate)) & ",")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance.ToString.TrimEnd(","))
                tmpDaysInLastMonthWithNegativeBallance.Clear()

                StrToWr.Append(delim) '201
                StrToWr.Append(USR.Billing.prevPersonalFee)
                StrToWr.Append(delim)
                StrToWr.Append(CInt(USR.Billing.prevPersonalFeeAlgoritm))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.prevPersonalFeePlaneDisable))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PersonalFeeAutomaticChanged))
                StrToWr.Append(delim) '205
                StrToWr.Append(USR.Billing.ProstoTV_UserID)
                StrToWr.Append(delim) '206
                StrToWr.Append(USR.Billing.MegogoTV_UserID)
                StrToWr.Append(delim) '207
                StrToWr.Append(USR.Billing.ProstoTV_UserPassword)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.MegogoLogin)
                StrToWr.Append(delim) '209
                StrToWr.Append(USR.Billing.MegogoPassword)
                StrToWr.Append(delim)
                ' Each entry in ProstoUsers is written as "ID*Login*Password/\". The trailing "/\"
                ' of the last entry is kept.
                For Each CurDate As User.BillingInfo.ProstoUserInfo In USR.Billing.ProstoUsers
                    tmpDaysInLastMonthWithNegativeBallance.Append(CurDate.ID & "*" & CurDate.Login & "*" & CurDate.Password & "/\")
                Next
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance)
                tmpDaysInLastMonthWithNegativeBallance.Clear()
                StrToWr.Append(delim)
                For Each CurDate As User.BillingInfo.ProstoPlaylistInfo In USR.Billing.ProstoPlaylist
                    ' Only playlist entries whose URL is longer than three characters are written,
                    ' each as "ID**URL~~".
                    If CurDate.URL.Length > 3 Then
                        tmpDaysInLastMonthWithNegativeBallance.Append(CurDate.ID & "**" & CurDate.URL & "~~")
                    End If
                Next
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance.ToString.TrimEnd("*"))
                tmpDaysInLastMonthWithNegativeBallance.Clear()
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.TelegramUserID)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.TelegramGoodUser))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PersonalFeeDayOfMonth)
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.StartedDate2))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.StopedDate2))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.DenyWEBaccess))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.PersonalFeeDayOfMonthChangeDate))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.StopedByDates))
                StrToWr.Append(delim)

                StrToWr.Append(DateToBinary(USR.Billing.FriendlyAccessLastStarted))
                StrToWr.Append(delim)
                ' Only start-log entries no more than Core_Base.MAX_STAT_DAYS old (measured
                ' against Now) are kept, joined by ";" with the last ";" trimmed. Older entries
                ' are left out of the string, even though they remain in the collection.
                For Each CurDate As Date In USR.Billing.FriendlyAccessStartLog
                    If (Now - CurDate).TotalDays <= Core_Base.MAX_STAT_DAYS Then
                        tmpDaysInLastMonthWithNegativeBallance.Append(DateToBinary(CurDate) & ";")
                    End If
                Next
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance.ToString.TrimEnd(";"))
                tmpDaysInLastMonthWithNegativeBallance.Clear()
                StrToWr.Append(delim)
                ' The friendly-access state is computed by IsFriendlyAccess at save time and is
                ' not read from a stored field.
                StrToWr.Append(Int(IsFriendlyAccess(USR)))
                StrToWr.Append(delim)
                ' These two timestamps go through Core_Base.DateToUNIXtime, not DateToBinary.
                StrToWr.Append(Core_Base.DateToUNIXtime(USR.Billing.LastConnected))
                StrToWr.Append(delim)
                StrToWr.Append(Core_Base.DateToUNIXtime(USR.Billing.LastDisconnected))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.ReLoginPAPhotspot)) '234
                StrToWr.Append(delim)
                tmpDaysInLastMonthWithNegativeBallance.Length = 0

                Dim tmpIPPool As User.BillingInfo.IPandPoolInfo
                ' Each pool entry adds "IP_INT~PoolGUID~ParentIPobj^". The last entry keeps its
                ' trailing "^".
                For iAccess As Integer = 0 To USR.Billing.IPandPool.Count - 1
                    tmpIPPool = USR.Billing.IPandPool(iAccess)
                    tmpDaysInLastMonthWithNegativeBallance.Append(CStr(tmpIPPool.IP_INT) & "~" & CStr(tmpIPPool.PoolGUID) & "~" & CStr(tmpIPPool.ParentIPobj) & "^")
                Next
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance)

                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.IPTVPORTAL_UserID)

                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.Sweet_UserID)
                StrToWr.Append(delim)

                StrToWr.Append(USR.Billing.IPTVPORTAL_UserLogin)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.IPTVPORTAL_UserPassword)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.RecomendedPay)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PersonalFeeDisableAtTariffChanged)) '249
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PersonalCreditDisableAtTariffChanged)) '250
                StrToWr.Append(delim) '251
                StrToWr.Append(USR.Billing.PaysCountInCurTariff)


                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.OfertaAccepted))
                StrToWr.Append(delim)
                StrToWr.Append(CInt(USR.Billing.DelayedFeeBlockReason))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.MoneyAccount)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Ind)
                StrToWr.Append(delim)

                StrToWr.Append(USR.Billing.MoneyBeforeSetAccount)
                StrToWr.Append(delim)

                tmpDaysInLastMonthWithNegativeBallance.Length = 0
                Try
                    ' Days with network activity use the same comma-joined DaysToUNIXtime2018 form
                    ' as the other day lists.
                    For Each CurDate As Date In USR.Billing.DaysInLastMonthWithNetActivity
                        tmpDaysInLastMonthWithNegativeBallance.Append(CStr(DaysToUNIXtime2018(CurDate)) & ",")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                StrToWr.Append(tmpDaysInLastMonthWithNegativeBallance.ToString.TrimEnd(","))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.SendToTelegram))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.DalnevelUploaded))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.Wink_UserName)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.Wink_OTTcode)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.PaysCountInCurTariff2)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.NoBalanceThisUser))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.PayWithAdminsChangeTarif2))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.NeedToUpdateRecomendations))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.PrevProcessedDate))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.LastFeeSize)
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.LastFeeSize2)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.UserWithoutAutoWebEnter))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.OnlySMS))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.NextTariffAtPayTime))
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.Billing.AfterBlockMonthPaymentNeeded))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastCheckReturnFromBlockTariff))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.LastPersonalFeeChanged))
                StrToWr.Append(delim)
                StrToWr.Append(DateToBinary(USR.Billing.PersonalCreditChangedDate))
                StrToWr.Append(delim)
                StrToWr.Append(USR.Billing.FriendlyAccessPrevPeriod)
                StrToWr.Append(delim)
                ' The billing string ends with LastFriendlyAccess and no trailing delimiter.
                StrToWr.Append(USR.Billing.LastFriendlyAccess)
                TrafSTR = Nothing
                IP_PAC = Nothing

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' Stored even after a failure part way through, so Billing may be short.
            Rez.Billing = StrToWr.ToString
            ' A billing string shorter than 99 characters is taken as a sign that the section
            ' failed early, and it is logged together with a stack trace. The short string is
            ' still returned.
            If Rez.Billing.Length < 99 Then Core_Base.WriteToLog("Null billing string: " & JsonConversionExtensions.GetStackTrace(), False)

            Try
                StrToWr = Nothing
                StrToWr = New StringBuilder

                ' Monthly limits section. Using AppendFormat("{0}", delim) gives the same text as
                ' Append(delim).
                StrToWr.Append(USR.MonthTrafLimits.MaxMonthTraffic)
                StrToWr.AppendFormat("{0}", delim) '0

                StrToWr.Append(USR.MonthTrafLimits.MinStepedPriority)
                StrToWr.AppendFormat("{0}", delim) '1
                StrToWr.Append(USR.MonthTrafLimits.MinStepedRx)
                StrToWr.AppendFormat("{0}", delim) '2
                StrToWr.Append(USR.MonthTrafLimits.MinStepedTx)
                StrToWr.AppendFormat("{0}", delim) '3

                StrToWr.Append(USR.MonthTrafLimits.StepPriority)
                StrToWr.AppendFormat("{0}", delim) '4
                StrToWr.Append(USR.MonthTrafLimits.StepRx)
                StrToWr.AppendFormat("{0}", delim) '5
                StrToWr.Append(USR.MonthTrafLimits.StepTx)
                StrToWr.AppendFormat("{0}", delim) '6

                ' This delimiter and the pair before BonusMonthTrafRx each leave an empty slot
                ' around CurMonthStart.
                StrToWr.AppendFormat("{0}", delim)
                StrToWr.AppendFormat("{0}", DateToBinary(USR.MonthTrafLimits.CurMonthStart)) '7

                StrToWr.AppendFormat("{0}", delim)
                StrToWr.AppendFormat("{0}", delim) '9
                StrToWr.Append(Int(USR.MonthTrafLimits.ResetTrafficOn1stDayInMonth))
                StrToWr.AppendFormat("{0}", delim) '10
                StrToWr.Append(Int(USR.MonthTrafLimits.BlockOnZero))
                StrToWr.AppendFormat("{0}", delim) '11
                StrToWr.Append(Int(USR.MonthTrafLimits.TrafLimActive))
                StrToWr.AppendFormat("{0}", delim) '12
                StrToWr.AppendFormat("{0}", USR.MonthTrafLimits.BonusMonthTrafRx) '13
                StrToWr.Append(delim)
                ' This section ends without a trailing delimiter.
                StrToWr.AppendFormat("{0}", USR.MonthTrafLimits.BonusMonthTrafTx) '14
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Rez.MonthTrafLimits = StrToWr.ToString

            Try
                StrToWr = Nothing
                StrToWr = New StringBuilder

                ' Daily limits use the same layout as the monthly ones, except that CurDayMoney
                ' and CurDayFeeMoney sit where the monthly section has
                ' ResetTrafficOn1stDayInMonth.
                StrToWr.Append(USR.DayTrafLimits.MaxDayTraffic)
                StrToWr.AppendFormat("{0}", delim) '0

                StrToWr.Append(USR.DayTrafLimits.MinStepedPriority)
                StrToWr.AppendFormat("{0}", delim) '1
                StrToWr.Append(USR.DayTrafLimits.MinStepedRx)
                StrToWr.AppendFormat("{0}", delim) '2
                StrToWr.Append(USR.DayTrafLimits.MinStepedTx)
                StrToWr.AppendFormat("{0}", delim) '3

                StrToWr.Append(USR.DayTrafLimits.StepPriority)
                StrToWr.AppendFormat("{0}", delim) '4
                StrToWr.Append(USR.DayTrafLimits.StepRx)
                StrToWr.AppendFormat("{0}", delim) '5
                StrToWr.Append(USR.DayTrafLimits.StepTx)
                StrToWr.AppendFormat("{0}", delim) '6

                StrToWr.AppendFormat("{0}", delim)
                StrToWr.AppendFormat("{0}", DateToBinary(USR.DayTrafLimits.CurDayStart)) '7

                StrToWr.AppendFormat("{0}", delim)
                StrToWr.AppendFormat("{0}", delim) '9
                StrToWr.Append(USR.DayTrafLimits.CurDayMoney)
                StrToWr.AppendFormat("{0}", delim) '10
                StrToWr.Append(USR.DayTrafLimits.CurDayFeeMoney)
                StrToWr.AppendFormat("{0}", delim) '10
                StrToWr.Append(Int(USR.DayTrafLimits.BlockOnZero))
                StrToWr.AppendFormat("{0}", delim) '11
                StrToWr.Append(Int(USR.DayTrafLimits.TrafLimActive))
                StrToWr.AppendFormat("{0}", delim) '12
                StrToWr.AppendFormat("{0}", USR.DayTrafLimits.BonusDayTrafRx) '13
                StrToWr.Append(delim)
                StrToWr.AppendFormat("{0}", USR.DayTrafLimits.BonusDayTrafTx) '14
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Rez.DayTrafLimits = StrToWr.ToString

            Try
                StrToWr = Nothing
                StrToWr = New StringBuilder
                ' Personal-data section. Most text fields go through Crp.Encrypt. Comments,
                ' ContractWithoutPreffix, the scan IDs, the first set of AddressComponents, VAT,
                ' UseBaseVAT and ZIP_CODE are written as stored.
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Address, False))
                StrToWr.Append(delim)
                StrToWr.Append(USR.PersonalInfo.Comments) '1
                StrToWr.Append(delim)
                StrToWr.Append(delim) '2
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.ICQ, False)) '3
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Mail, False)) '4
                StrToWr.Append(delim)
                StrToWr.Append(USR.PersonalInfo.ContractWithoutPreffix) '5
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Passport, False)) '6
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.MobileTel, False)) '7
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.HomeTel, False)) '8
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.BornIn, False)) '9
                StrToWr.Append(delim)
                ' The birth date is first turned into a number by DateToBinary, then converted to
                ' text and encrypted.
                StrToWr.Append(Crp.Encrypt(CStr(DateToBinary(USR.PersonalInfo.BornDate)), False)) '10
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Principal, False)) '12
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Bank, False)) '13
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.RS, False)) '14
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.KS, False)) '15
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.INN, False)) '16
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.KPP, False)) '17
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.BIK, False)) '18
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.OGRN, False)) '19
                StrToWr.Append(delim) '20
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Comments2, False))
                StrToWr.Append(delim) '21
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Comments3, False))
                StrToWr.Append(delim) '22
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Address2, False))
                StrToWr.Append(delim) '23
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Skype, False)) '24
                StrToWr.Append(delim) '25
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Comments4, False))
                StrToWr.Append(delim) '26
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Inform, False))
                StrToWr.Append(delim) '27
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Inform2, False))
                StrToWr.Append(delim) '28
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Company, False))
                StrToWr.Append(delim) '29
                StrToWr.Append(USR.PersonalInfo.PassportScanID)
                StrToWr.Append(delim) '30
                StrToWr.Append(USR.PersonalInfo.Address2ScanID)
                StrToWr.Append(delim) '31
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.Name, False))
                StrToWr.Append(delim) '32
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.SecondName, False))
                StrToWr.Append(delim) '33
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.ThirdName, False))
                StrToWr.Append(delim) '34
                StrToWr.Append(GetFilesStr(USR.PersonalInfo.UserFiles)) 'Шифруется в функции
                StrToWr.Append(delim) '35
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.PassportVidan, False)) '36
                StrToWr.Append(delim) '37
                StrToWr.Append(Crp.Encrypt(CStr(DateToBinary(USR.PersonalInfo.PassportDate)), False)) '38
                StrToWr.Append(delim) '39
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.PassportCode, False)) '40
                StrToWr.Append(delim) '41
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.PassportSeria, False)) '42
                StrToWr.Append(delim) '43
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.PassportNumber, False)) '44
                StrToWr.Append(delim) '45
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.LS, False)) '46
                StrToWr.Append(delim) '47
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.LegalAddress, False)) '48
                StrToWr.Append(delim) '47
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.MailingAddress, False)) '50
                StrToWr.Append(delim) '47
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.BillingAddress, False)) '52
                StrToWr.Append(delim) '47
                ' AddressComponents must hold at least seven items. If index 6 is missing, the
                ' exception ends this section at this point.
                StrToWr.Append(USR.PersonalInfo.AddressComponents(0)) '54
                StrToWr.Append(delim) '47
                StrToWr.Append(USR.PersonalInfo.AddressComponents(1)) '56
                StrToWr.Append(delim) '47
                StrToWr.Append(USR.PersonalInfo.AddressComponents(2)) '58
                StrToWr.Append(delim) '47
                StrToWr.Append(USR.PersonalInfo.AddressComponents(3)) '60
                StrToWr.Append(delim) '47
                StrToWr.Append(USR.PersonalInfo.AddressComponents(4)) '62
                StrToWr.Append(delim) '47
                StrToWr.Append(USR.PersonalInfo.AddressComponents(5)) '64
                StrToWr.Append(delim) '47
                StrToWr.Append(USR.PersonalInfo.AddressComponents(6)) '66
                StrToWr.Append(delim) '47
                Dim AddDataStr As New StringBuilder
                ' Custom fields are walked from last to first, so they appear in the string in
                ' reverse order. Each record is "FieldGUID~~value/\".
                For i As Integer = USR.PersonalInfo.Fields.Count - 1 To 0 Step -1
                    Try
                        Dim cur As User.PersonalInfo2.FieldsAndValues = USR.PersonalInfo.Fields.Item(i)
                        Dim curVal As String = ""
                        ' Text, list, GPS, IP and MAC values are all encrypted unchanged, and so
                        ' are numeric values in the branch below.
                        If cur.FieldType = FieldTypeInfo.TextValue Or cur.FieldType = FieldTypeInfo.ListValue Or cur.FieldType = FieldTypeInfo.GPS_Coords Or cur.FieldType = FieldTypeInfo.IP_Address Or cur.FieldType = FieldTypeInfo.MAC_Address Then
                            curVal = Crp.Encrypt(cur.FieldValue, False) '76
                        ElseIf cur.FieldType = FieldTypeInfo.NumValue Then
                            curVal = Crp.Encrypt(cur.FieldValue, False) '76
                        ElseIf cur.FieldType = FieldTypeInfo.DateValue Then
                            ' A date field whose value is not numeric is skipped completely:
                            ' Continue For writes no record for it.
                            If IsNumeric(cur.FieldValue) = True Then
                                curVal = Crp.Encrypt(DateToBinary(cur.FieldValue), False) '76
                            Else
                                Continue For
                            End If
                        ElseIf cur.FieldType = FieldTypeInfo.Master Then
                            ' For a master field, array elements are joined by "||" and then
                            ' encrypted. A value that is not an array leaves curVal as "", but a
                            ' record with an empty value is still written.
                            If IsArray(cur.FieldValue) Then
                                Dim tmp2 As New StringBuilder
                                For i2 As Integer = 0 To cur.FieldValue.Length - 1
                                    If i2 > 0 Then tmp2.Append("||")
                                    tmp2.Append(cur.FieldValue(i2))
                                Next
                                curVal = Crp.Encrypt(tmp2.ToString, False) '76
                                tmp2.Clear()
                                tmp2 = Nothing
                            End If
                        ElseIf cur.FieldType = FieldTypeInfo.FlagValue Then
                            curVal = Crp.Encrypt(Int(cur.FieldValue), False) '76
                        ElseIf cur.FieldType = FieldTypeInfo.Speed Then
                            Dim sngVal As Settings.SpeedFieldInfo = cur.SpeedField
                            ' Speed and traffic fields are written in plain text, with their parts
                            ' joined by "||".
                            curVal = DateToBinary(sngVal.RxDate) & "||" & DateToBinary(sngVal.TxDate) & "||" & sngVal.RxTraf & "||" & sngVal.TxTraf & "||" & CStr(sngVal.CurRx) & "||" & CStr(sngVal.CurTx) '76
                        ElseIf cur.FieldType = FieldTypeInfo.Traffic Then
                            Dim sngVal As Settings.TrafficFieldInfo = cur.TrafField
                            curVal = CStr(sngVal.CurDayTraffic) & "||" & CStr(sngVal.CurDayTrafficOut) & "||" & CStr(sngVal.CurMonthTraffic) & "||" & CStr(sngVal.CurMonthTrafficOut) & "||" & CStr(sngVal.Traffic) & "||" & CStr(sngVal.TrafficOut) '76
                        ElseIf cur.FieldType = FieldTypeInfo.File Or cur.FieldType = FieldTypeInfo.Stock Then
                            If IsArray(cur.FieldValue) Then
                                Dim tmp2 As New StringBuilder
                                For i2 As Integer = 0 To cur.FieldValue.Length - 1
                                    If i2 > 0 Then tmp2.Append("||")
                                    tmp2.Append(cur.FieldValue(i2))
                                Next
                                curVal = Crp.Encrypt(tmp2.ToString, False) '76
                                tmp2.Clear()
                                tmp2 = Nothing
                            End If
                        End If
                        ' Any "/\" in the value becomes "#SPR#" so that it cannot end the record
                        ' early. A field type matched by no branch still gets a record with an
                        ' empty value.
                        AddDataStr.Append(cur.FieldGUID & "~~" & curVal.Replace("/\", "#SPR#") & "/\")
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                StrToWr.Append(AddDataStr)
                AddDataStr.Clear()
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.ShortAddress, False)) '88
                StrToWr.Append(delim)
                StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.ContactPerson, False)) '88

                ' The seven text address components are encrypted, each one preceded by a
                ' delimiter.
                For i As Integer = 0 To 6
                    StrToWr.Append(delim)
                    StrToWr.Append(Crp.Encrypt(USR.PersonalInfo.AddressComponentsStr(i), False)) '54
                Next
                StrToWr.Append(delim)
                StrToWr.Append(USR.PersonalInfo.VAT)
                StrToWr.Append(delim)
                StrToWr.Append(Int(USR.PersonalInfo.UseBaseVAT))
                StrToWr.Append(delim)
                StrToWr.Append(USR.PersonalInfo.ZIP_CODE)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Rez.PersonalInfo = StrToWr.ToString
            Try
                StrToWr = Nothing
                StrToWr = New System.Text.StringBuilder
                ' If TimeBillingData is Nothing, Rez.TimeBillingData keeps whatever default
                ' UsersReturnInfo gives it.
                If Not IsNothing(USR.Billing.TimeBilling.TimeBillingData) Then
                    For Each ss As String In USR.Billing.TimeBilling.TimeBillingData
                        StrToWr.Append(ss & "/\")
                    Next
                    ' Every item is followed by "/\". A result shorter than three characters can
                    ' only be a single empty item, and it becomes "". Otherwise the last two
                    ' characters are cut off, so ["a","b"] gives "a/\b".
                    If StrToWr.ToString.Length < 3 Then
                        Rez.TimeBillingData = ""
                    Else
                        Rez.TimeBillingData = StrToWr.ToString.Substring(0, StrToWr.Length - 2)
                    End If
                End If
                SrvStr = Nothing
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try
            ' The result can hold partial sections, because each section's failure was already
            ' logged above.
            Return Rez
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached only when the outer Catch runs. It returns an empty result with no fields
        ' filled.
        Return New Core_Base.UsersReturnInfo
    End Function

End Class
End Namespace
