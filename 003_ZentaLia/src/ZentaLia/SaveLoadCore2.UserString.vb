' Serializes one user into a single "UserItem" XML element whose attributes are long positional
' strings, with fields joined by "||". GetUSRString2 builds the Autorize, Billing, MonthTrafLimits
' and DayTrafLimits strings one after another in a single reused StringBuilder, optionally adds
' PersonalInfo, then TimeBillingData. Service records are built first because Billing embeds them
' later. Each section has its own Try/Catch, so a failing field is logged and the element is still
' closed. The output depends on append order alone, so inserting, removing or reordering an Append
' shifts every later field in that attribute.
Imports System.Text
Imports System.Xml
Namespace ZentaLia
Partial Class SaveLoadCore
    ''' <summary>
    ''' USR is read and, in two places, updated (ArchivedDate and DelayedPayPrevSize2). MyXML must
    ''' be positioned where a new element may start. NeedPINFO adds the PersonalInfo attribute.
    ''' IsAPI fills seven live fields in Billing and drops the day-history lists.
    ''' ForseSystemPayments includes unchanged system payments and also drops the negative and
    ''' positive balance day lists.
    ''' </summary>
    Public Sub GetUSRString2(USR As User, MyXML As XmlTextWriter, NeedPINFO As Boolean, IsAPI As Boolean, ForseSystemPayments As Boolean)
        ' The outer Try catches anything the section Trys miss, such as a failure in
        ' WriteStartElement or in the CryptoPass write. The error is logged and not rethrown, so
        ' the caller cannot tell that the element may be incomplete.
        Try
            ' Attributes can only be written while the start tag is still open, so every
            ' WriteAttributeString below must come before any child content. WriteEndElement at
            ' the end closes this element.
            MyXML.WriteStartElement("UserItem")

            'Autorize
            '_____________________________________________________________________________________________________________________
            Dim a As String = "||"
            ' curServ and NewServ are filled here, before the Autorize section, but are only
            ' appended inside Billing (curServ in the services slot, NewServ near the end).
            ' Building them early keeps one pass over CurServices for both outputs.
            Dim curServ = New Text.StringBuilder()
            Dim NewServ = New Text.StringBuilder()

            ' Each current service becomes one record in curServ. Null entries are skipped, and an
            ' exception in one entry is logged and only that entry is lost.
            For i = 0 To USR.Billing.CurServices.Count - 1
                Dim cr = USR.Billing.CurServices(i)
                Try
                    If Not IsNothing(cr) Then
                        curServ.Append(cr.DstGUID & "/*" & DateToBinary(cr.LastFeeDate) & "/*" & cr.PlanedState & "/*" & cr.CurPays & "/*/*" & DateToBinary(cr.StartDate) & "/*" & Math.Round(cr.PersonalFee, 2, MidpointRounding.AwayFromZero) & "/*" & CInt(cr.PersonalFeeAlgoritm) & "/*" & Int(cr.PersonalFeePlaneDisable) & "/*" & DateToBinary(cr.PersonalFeeDisableTime) & "/*" & Int(cr.BlockedWithNoMoney) & "/*" & Int(cr.MinusOnPrevPay) & "/*" & cr.Tag & "/*" & Int(cr.PersonalFeeDisableAtTariffChanged) & "/*" & cr.StockMultiplier & "/\")
                        ' Only services with a non-zero fee algorithm go into NewServ, as
                        ' "~"-separated fields ending in "*". With two such services the text is
                        ' "guid~fee~alg~flag~date*guid~fee~alg~flag~date*", and with none it is
                        ' empty.
                        If cr.PersonalFeeAlgoritm <> 0 Then
                            NewServ.Append(cr.DstGUID & "~" & Math.Round(cr.PersonalFee, 2, MidpointRounding.AwayFromZero) & "~" & CInt(cr.PersonalFeeAlgoritm) & "~" & Int(cr.PersonalFeePlaneDisable) & "~" & DateToBinary(cr.PersonalFeeDisableTime) & "*")
                        End If
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
            Next
            ' This one builder is reused for every attribute. Each section replaces it with a
            ' fresh instance before its first Append, so one section's text cannot leak into the
            ' next.
            Dim CryptoTMP As New Text.StringBuilder()
            Try
                CryptoTMP.Length = 0
                CryptoTMP.Append(USR.Autorize.Client)
                CryptoTMP.Append(a)
                ' Date1 is appended only when IsDate accepts it. Otherwise the slot stays empty
                ' between the two separators, and the field count does not change.
                If IsDate(USR.Autorize.Date1) Then CryptoTMP.Append(Core_Base.DateToBinary(USR.Autorize.Date1))
                CryptoTMP.Append(a)
                If IsDate(USR.Autorize.Date2) Then
                    Dim mDate As Date = USR.Autorize.Date2
                    ' Contains(999) converts the number to "999" and tests the year's digits.
                    ' Years such as 2999, 9999 and also 1999 all match, and the date is then
                    ' written as Date.MaxValue.
                    If mDate.Year.ToString.Contains(999) Then mDate = Date.MaxValue
                    CryptoTMP.Append(Core_Base.DateToBinary(mDate))
                End If
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Autorize.Enabled))
                CryptoTMP.Append(a)
                ' These builders collect one column per IP/MAC entry. Each column is later
                ' appended to CryptoTMP as its own "||" field, with entries separated by ";".
                Dim ips As New Text.StringBuilder,
                    logins As New Text.StringBuilder,
                    descript As New Text.StringBuilder,
                    dates As New Text.StringBuilder,
                    indexes As New Text.StringBuilder,
                    LastActiveTimes As New Text.StringBuilder,
                    GUIDS As New Text.StringBuilder,
                    WhiteIptList As New Text.StringBuilder,
                    CallerIDs As New Text.StringBuilder
                Dim IPandMacList As New List(Of Settings.IP_MAC_Info)
                ' The entries are copied into a local list under a lock on the IP_MAC collection,
                ' so the loops below read a stable snapshot. The traffic loops in the Billing
                ' section read USR.Autorize.IP_MAC directly instead.
                SyncLock USR.Autorize.IP_MAC
                    IPandMacList.AddRange(USR.Autorize.IP_MAC)
                End SyncLock
                ' All entries except the last are written with a trailing ";", and the loop at 74
                ' writes the last one without it. With three entries ips becomes "ip1;ip2;ip3".
                ' With one entry this loop does not run. With none, neither loop writes anything.
                For i = 0 To IPandMacList.Count - 2
                    Try
                        Dim cr = IPandMacList(i)
                        ips.Append(cr.RealIP & ";")
                        logins.Append(cr.MAC & ";")
                        dates.Append(CStr(Core_Base.DateToBinary(cr.CreationDate)) & ";")
                        descript.Append(cr.Comment & ";")
                        indexes.Append(cr.Acc_index & ";")
                        LastActiveTimes.Append(CStr(Core_Base.DateToBinary(cr.LastActiveTime)) & ";")
                        GUIDS.Append(cr.GUID & ";")
                        WhiteIptList.Append(Int(cr.IsWhiteIP) & ";")
                        CallerIDs.Append(cr.CallerID & ";")

                    Catch ex As Exception
                        ' A failing entry is logged and skipped, but columns that were already
                        ' appended for that entry stay. The columns can then differ in length.
                        Core_Base.ErrorToLog(ex, , True)
                    End Try
                Next
                ' This loop runs at most once, for index Count - 1. When the list is empty that
                ' index is -1, and the guard on the next line exits before IPandMacList(-1) would
                ' throw.
                For i = IPandMacList.Count - 1 To IPandMacList.Count - 1
                    If i < 0 Then Exit For
                    Try
                        Dim cr = IPandMacList(i)
                        ips.Append(cr.RealIP)
                        logins.Append(cr.MAC)
                        dates.Append(Core_Base.DateToBinary(cr.CreationDate))
                        descript.Append(cr.Comment)
                        indexes.Append(cr.Acc_index)
                        LastActiveTimes.Append(Core_Base.DateToBinary(cr.LastActiveTime))
                        GUIDS.Append(cr.GUID)
                        WhiteIptList.Append(Int(cr.IsWhiteIP))
                        CallerIDs.Append(cr.CallerID)
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, , True)
                    End Try
                Next
                CryptoTMP.Append(ips.ToString())
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Autorize.Login)
                CryptoTMP.Append(a)
                CryptoTMP.Append(logins.ToString())
                CryptoTMP.Append(a)
                'pass
                CryptoTMP.Append("")
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Autorize.DialInName)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Autorize.PrevIP)
                ' Several bare separators in a row produce empty fields. They keep the positions
                ' of the following fields fixed, so they must not be removed.
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Autorize.InterfaseName)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.ActiveState.LastActiveTraffic)
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.ActiveState.LastActiveTime))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Autorize.IgnoreARP_IP))
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Autorize.ShortGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.ActiveState.WebAutorized))
                CryptoTMP.Append(a) 'MSGtoSend
                ' Pending messages are joined with "/\" inside one "||" field. If the list is
                ' empty the field is empty.
                CryptoTMP.Append(Join(USR.ActiveState.MSGtoSend.ToArray(), "/\"))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.ActiveState.TIClientGUID)

                CryptoTMP.Append(a)

                CryptoTMP.Append(descript)
                CryptoTMP.Append(a)
                'MAC2 used for many MAC save
                Dim CurMACstr As New Text.StringBuilder()
                For i As Integer = 1 To IPandMacList.Count - 1
                    Try
                        ' Any "|" in the encrypted password is replaced by "#VP#". A raw "|" next
                        ' to another could form the "||" field separator and break the positional
                        ' split.
                        CurMACstr.Append(CStr(IPandMacList(i).AdditionalCrendential.Login & "**" & Crp.Encrypt(IPandMacList(i).AdditionalCrendential.Pass, False).Replace("|", "#VP#") & "/|\"))
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next

                CryptoTMP.Append(CurMACstr.ToString)
                CryptoTMP.Append(a)
                CurMACstr = New Text.StringBuilder()
                ' PPP addresses are joined with "~" for every entry, including index 0, with no
                ' trailing separator. For two entries the result is "ppp1~ppp2", and for an empty
                ' list it is an empty string.
                Dim lastMacIndex As Integer = IPandMacList.Count - 1
                For i As Integer = 0 To lastMacIndex
                    Try
                        CurMACstr.Append(CStr(IPandMacList(i).PPP_IP + If(i < lastMacIndex, "~", "")))
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next

                CryptoTMP.Append(CurMACstr.ToString)
                CryptoTMP.Append(a)

                CryptoTMP.Append(DateToBinary(USR.Billing.LastActiveTime2))
                CryptoTMP.Append(a)
                CryptoTMP.Append(indexes.ToString())
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Autorize.Accs)
                CryptoTMP.Append(a)
                CryptoTMP.Append(dates)
                CryptoTMP.Append(a)
                CryptoTMP.Append(LastActiveTimes)
                CryptoTMP.Append(a)
                ' Any "||" in the host name is removed so the value cannot be read as a field
                ' boundary.
                CryptoTMP.Append(USR.ActiveState.HostName.Replace("||", ""))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.ActiveState.DetailViewEnabled))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Autorize.ShortGUID2)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Autorize.HotSpot))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.Connected))
                CryptoTMP.Append(a) 'PPP dialin name
                CryptoTMP.Append(USR.Autorize.DialInName)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.ActiveState.SingleMACimport))
                CryptoTMP.Append(a)
                CryptoTMP.Append(GUIDS)
                CryptoTMP.Append(a)
                ' IsWhiteIP flags were written with ";" after every entry but the last. TrimEnd
                ' here only removes stray ";" characters at the end, which can be left when an
                ' entry fails partway.
                CryptoTMP.Append(WhiteIptList.ToString.TrimEnd(";"))
                CryptoTMP.Append(a)
                CryptoTMP.Append(CallerIDs.ToString())

            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try

            'Autorize /\
            MyXML.WriteAttributeString("Autorize", CryptoTMP.ToString)
            '_____________________________________________________________________________________________________________________

            'Billing
            '_____________________________________________________________________________________________________________________
            Try
                ' From here on the Billing string is built. Unlike Autorize, it starts with a "||"
                ' separator, so its first field is empty.
                CryptoTMP = Nothing
                CryptoTMP = New Text.StringBuilder()
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.Money)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.Priority)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.StatusON))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TopRx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TopTx)
                CryptoTMP.Append(a) 'Traffic
                Dim RoorTraffic = New Text.StringBuilder()
                ' Incoming traffic for every IP/MAC entry is joined with "~". Values 10 and 20
                ' give "10~20". The separator is added only when the builder already has text, so
                ' there is no leading or trailing "~".
                For i As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                    Try
                        RoorTraffic.Append(If(RoorTraffic.ToString().Length > 0, "~", "") & CStr(USR.Autorize.IP_MAC(i).Traffic))
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next
                CryptoTMP.Append(RoorTraffic.ToString)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.UseTimeBilling))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.BurstProz)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.BurstTime)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.SMSFirstSend_ByDays))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.SMSSecondSend_ByDays))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.Billing.PrevConnectionEstablishedAt))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.ConnectionEstablishedAt))
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.FeeDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastSMSWillBeSended))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.NoSendSMMore))
                CryptoTMP.Append(a)
                ' An empty placeholder keeps the following MTstatusON field at its fixed position.
                CryptoTMP.Append("")
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MTstatusON)
                CryptoTMP.Append(a)
                Dim RoorTraffic2 = New Text.StringBuilder()
                ' Same join as the incoming traffic loop, but for outgoing traffic, and with the
                ' same order of entries. Values 5 and 7 give "5~7".
                For i As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                    Try
                        RoorTraffic2.Append(If(RoorTraffic2.ToString().Length > 0, "~", "") & CStr(USR.Autorize.IP_MAC(i).TrafficOut))

                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next
                CryptoTMP.Append(RoorTraffic2.ToString)
                CryptoTMP.Append(a)

                CryptoTMP.Append(USR.Billing.SpentMoney)
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.TurboStartIn))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.SpentMoneyByTrafficAtDay)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.DelayedPayStartIn))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.DelayedPayPrevSize)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.DelayedPayPrevSizeDays)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.LanFromBallance)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PayMoneysAfterDelayedFee)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PayDaysAfterDelayedFee)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PrevMoney)
                CryptoTMP.Append(a)
                ' Two constant zeros take up fixed slots so the tariff fields that follow keep
                ' their positions.
                CryptoTMP.Append(0)
                CryptoTMP.Append(a)
                CryptoTMP.Append(0)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.CurrTarifActivated))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.NextTarif)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.NextTarifChangeDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.AdminsTarifChanged))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PayWithAdminsChangeTarif))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.AutoPromisePay))
                CryptoTMP.Append(a)
                CryptoTMP.Append(curServ)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.DelayedPayPrevStart))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastCashAdd))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastPayInCurMonth))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.DaysInLastMonthWithNegativeBallance)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.CurrMonthOnNegativeBallance))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.CreationDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MoneyPrevSMSsend)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PaysInCurMonth)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.FixedMAC))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.DropStaticMAC))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.DropDynamicMAC))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing._PrevTarifGUID)
                CryptoTMP.Append(a)
                ' Writing the string has a side effect here. If the tariff is archived and
                ' ArchivedDate is still the default Date, ArchivedDate is set to the current time
                ' on USR. For a tariff that is not archived, a default Date is written instead.
                If USR.Billing.Tarif.Archive Then
                    If USR.Billing.ArchivedDate = New Date() Then USR.Billing.ArchivedDate = Now
                End If
                CryptoTMP.Append(DateToBinary(If(USR.Billing.Tarif.Archive, USR.Billing.ArchivedDate, New Date())))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MinusOnPrevPay)
                CryptoTMP.Append(a)

                ' Per-TikGUID traffic is written as TikGUID~Rx~Tx~ for each entry, with a trailing
                ' "~" every time. For one entry the result is "g~100~50~".
                Dim userMikroTikTraffic = New StringBuilder()
                For i As Integer = 0 To USR.Billing.UserMikrotikTraffic.Count - 1
                    Try
                        userMikroTikTraffic.Append(CStr(USR.Billing.UserMikrotikTraffic(i).TikGUID) & "~")
                        userMikroTikTraffic.Append(CStr(USR.Billing.UserMikrotikTraffic(i).Rx) & "~")
                        userMikroTikTraffic.Append(CStr(USR.Billing.UserMikrotikTraffic(i).Tx) & "~")
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next
                CryptoTMP.Append(userMikroTikTraffic.ToString())
                CryptoTMP.Append(a)
                ' The group GUID is written only when the group has a non-empty name. Otherwise 0
                ' is written.
                CryptoTMP.Append(If(USR.Billing.Group.Name.Length > 0, USR.Billing.Group.GUID, 0))
                CryptoTMP.Append(a)

                CryptoTMP.Append(USR.Billing.PersonalCredit)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.FeeTime))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PersonalFee)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MasterGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.BlockedAfterPay))
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.ReservationStart))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.ReservationNextState)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.ReservationChangeTime))
                CryptoTMP.Append(a)
                CryptoTMP.Append(CInt(USR.Billing.PersonalFeeAlgoritm))
                CryptoTMP.Append(a)
                CryptoTMP.Append(CInt(USR.Billing.PersonalCreditAlgoritm))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastSMSSendAction))
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.DelayedFeeLen)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TurboLen)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.MinusOnPrevPay))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.StopedDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.UsePersonalGuarantieedSpeed))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PersonalGuarantieedSpeed))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PersonalGuarantieedType)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.Tarif.GUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TurboGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.DelayedFeeGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.ReservingParentGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.NextReservationGUID)
                CryptoTMP.Append(a)
                ' DelayedTurboPay is followed directly by the day and month traffic fields. Each
                ' of these fields starts with its own separator at 408.
                CryptoTMP.Append(USR.Billing.DelayedTurboPay)
                'curMonthTrafs
                Dim curMonthTrafRx = New Text.StringBuilder()
                Dim curMonthTrafTx = New Text.StringBuilder()
                Dim curOneMonthTrafRx = New Text.StringBuilder()
                Dim curOneMonthTrafTx = New Text.StringBuilder()
                Try
                    ' A single Try covers the whole loop, so one failing entry stops all four
                    ' traffic lists at that point. The lists keep what they had before the
                    ' failure.
                    For i As Integer = 0 To USR.Autorize.IP_MAC.Count - 1
                        Dim Mac = USR.Autorize.IP_MAC(i)
                        curMonthTrafRx.Append(If(curMonthTrafRx.ToString().Length > 0, "~", "") & CStr(Mac.CurDayTraffic))
                        curMonthTrafTx.Append(If(curMonthTrafTx.ToString().Length > 0, "~", "") & CStr(Mac.CurDayTrafficOut))
                        curOneMonthTrafRx.Append(If(curOneMonthTrafRx.ToString().Length > 0, "~", "") & CStr(Mac.CurMonthTraffic))
                        curOneMonthTrafTx.Append(If(curOneMonthTrafTx.ToString().Length > 0, "~", "") & CStr(Mac.CurMonthTrafficOut))
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                CryptoTMP.Append(a)
                CryptoTMP.Append(curMonthTrafRx.ToString())
                CryptoTMP.Append(a)
                CryptoTMP.Append(curMonthTrafTx.ToString())
                CryptoTMP.Append(a)
                CryptoTMP.Append(curOneMonthTrafRx.ToString())
                CryptoTMP.Append(a)
                CryptoTMP.Append(curOneMonthTrafTx.ToString())
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.DaysInLastMonthWithReservation)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.Billing.CurrMonthOnReservation))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.Billing.LastFeeProcessed))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.FirstSMSConnect)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.UsePersonalSpeed))
                CryptoTMP.Append(a)

                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.Billing.RemovedDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PrevDelayedFeeCost)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PayedAfterDelayedFee)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.MovedOnBlockTarif))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.NeedToPayAndNoMoney))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PayAfterPromisedPayment)
                CryptoTMP.Append(a)
                ' The value is appended before the check below. If Size2 is 5 and Size is 7.125,
                ' "5" is written here and USR is then updated to 7.13. That new value only appears
                ' in the next serialization.
                CryptoTMP.Append(USR.Billing.DelayedPayPrevSize2)
                If USR.Billing.DelayedPayPrevSize2 < USR.Billing.DelayedPayPrevSize Then USR.Billing.DelayedPayPrevSize2 = Math.Round(USR.Billing.DelayedPayPrevSize, 2, MidpointRounding.AwayFromZero)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.DelayedFeeClosedAt)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.ActiveState.DaysToStop3)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.Billing.LastDelayedFeeTime))
                Dim ScheduledPayingText = New Text.StringBuilder()
                For i As Integer = 0 To USR.Billing.ScheduledPaying.Count - 1
                    Dim payItem = USR.Billing.ScheduledPaying(i)
                    Try
                        If Not IsNothing(payItem) Then
                            With payItem
                                If Not .IsSystemPayment Or .Changed Or ForseSystemPayments Then
                                    ScheduledPayingText.Append(Core_Base.DateToUNIXtime(.PayDate) & "**" & .PaySize & "**" & .Comment & "**" & .GUID & "**" & CInt(.PeriodType) & "**" & Int(.IsSystemPayment) & "**" & .DstGUID & "**" & .PrevGUID & "**" & .SystemPayInitializer & "**" & .SystemPayAction & "**" & Int(.Part) & "**" & Int(.Changed) & "**" & Int(.ThisIsPersonalFee) & "**" & Int(.Locked) & "/*\")
                                End If
                            End With
                        End If
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex)
                    End Try
                Next
                CryptoTMP.Append(a)
                CryptoTMP.Append(ScheduledPayingText)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.DelayedFeeAlreadyPayed))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.ActiveState.StatusGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing._PrevGroupGUID)
                CryptoTMP.Append(a)
                ' Both branches add exactly seven separators: seven values with seven separators
                ' in API mode, or seven bare separators otherwise. Because of that, the encrypted
                ' password and every field after it stay at the same position in both modes.
                If IsAPI Then
                    CryptoTMP.Append(USR.ActiveState.CurRx)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.ActiveState.CurTx)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.Billing.SetRx)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.Billing.SetTx)
                    ' The next tariff is looked up by GUID only to write its name. If the lookup
                    ' returns Nothing, an empty name is written.
                    Dim olg = FindIndexCore.FindTarifIndexFromGUID(USR.Billing.NextTarif)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(If(Not IsNothing(olg), olg.Name, ""))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.Billing.Group.Name)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.ActiveState.DaysToStop3)
                    CryptoTMP.Append(a)
                Else
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(a)
                End If

                ' The password passes through Crp.Encrypt and "|" is replaced by "#VP#", so it
                ' cannot produce a "||" boundary inside Billing.
                CryptoTMP.Append(Crp.Encrypt(USR.Autorize.Pass, False).Replace("|", "#VP#"))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.BlockedAfterPay2))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.StartDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MinusOnTarifGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PrevMyCredit)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastFeeWriteOff))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastFeeWriteOff2))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.ChangeTariffInitiator)
                CryptoTMP.Append(a)

                CryptoTMP.Append(Int(USR.Billing.StartMeAt1St))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.StartMeAt1StDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.SmotreshkaUserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.SmotreshkaLogin)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PayDateChangedAfterMinus))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PersonalFeePlaneDisable))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.PersonalFeeDisableTime))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PersonalCreditPlaneDisable))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.PersonalCreditDisableTime))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PaysInPrevMonth)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastPromisePayEnded))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PrevLanFromBallance)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.AgentLastConnectionTime))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.WebAuthStarted))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.SyncMacAndIP)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.SyncMacAndIP_Adr)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.ActiveState._LastActivityFromTikGUID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.ChangeTarifDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.BlockedWithNoMoney))
                ' TQ is a scratch builder reused for several list fields. It is cleared or has its
                ' Length set to 0 between uses, so each list starts empty.
                Dim TQ = New Text.StringBuilder()
                Try
                    ' Days with a negative balance are converted with DaysToUNIXtime2018 and
                    ' joined with ",". The trailing comma is trimmed. For API output, or when
                    ' ForseSystemPayments is set, the field is empty.
                    If Not IsAPI And ForseSystemPayments = False Then
                        For Each cc In USR.Billing.DaysInLastMonthWithNegativeBallance2
                            TQ.Append(CStr(Core_Base.DaysToUNIXtime2018(cc)) & ",")
                        Next
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                CryptoTMP.Append(a)
                CryptoTMP.Append(TQ.ToString.TrimEnd(","))
                TQ.Clear()
                ' TQ was just cleared, so this field is always empty. It holds a slot between the
                ' negative and positive balance lists.
                CryptoTMP.Append(a)
                CryptoTMP.Append(TQ.ToString.TrimEnd(","))
                TQ.Clear()
                Try
                    ' The positive balance days follow the same rule as the negative ones: they
                    ' are only written when the call is neither for the API nor forced.
                    If Not IsAPI And ForseSystemPayments = False Then
                        For Each cc In USR.Billing.DaysInLastMonthWithPositiveBallance2
                            TQ.Append(CStr(Core_Base.DaysToUNIXtime2018(cc)) & ",")
                        Next
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                CryptoTMP.Append(a)
                CryptoTMP.Append(TQ.ToString.TrimEnd(","))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PersonalFeeWithServices))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.RealDelayedPayPrevStart))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PaymentMinutes)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.PrevChangeTarifDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.SmotreshkaPass)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.AdrCoords)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.OmegaTVUserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.OmegaTVStatusON))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.OmegaTVactivationCode)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.OmegaTVlastRetrActivationCode))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TV24hUserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.TV24hStatusON))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TV24hLogin)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.UserWithoutDelayedFee))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TrinitY_UserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.SetCreditCashierGUID)
                ' The per-TikGUID builder is reused to join early activated service GUIDs with a
                ' single "|". Two GUIDs give "g1|g2" after the trailing "|" is trimmed.
                userMikroTikTraffic.Clear()
                For Each gd In USR.Billing.EarlyActivatedServices
                    userMikroTikTraffic.Append(gd & "|")
                Next
                CryptoTMP.Append(a)
                CryptoTMP.Append(userMikroTikTraffic.ToString().TrimEnd("|"))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.SMSFirstSend_ByMoney))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.SMSSecondSend_ByMoney))
                CryptoTMP.Append(a)
                CryptoTMP.Append(CInt(USR.Billing.BlockReason))
                CryptoTMP.Append(a)
                ' NewServ holds only the services with a non-zero fee algorithm. It is empty when
                ' there are none, and the field stays in place.
                CryptoTMP.Append(NewServ)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.HotSpotIP)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.WAN_Interface)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.NoReadDBmoneyOnStartup))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.OmegaTVplaylistURL)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.UserSideID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastPortPayDate))
                CryptoTMP.Append(a)
                TQ.Length = 0
                Try
                    ' Reservation start days are written as ",". TQ.Length was set to 0 just
                    ' before, so leftovers from earlier lists are gone.
                    For Each cc In USR.Billing.ReservStartsPerYear
                        TQ.Append(CStr(Core_Base.DaysToUNIXtime2018(cc)) & ",")
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                CryptoTMP.Append(TQ.ToString.TrimEnd(","))
                TQ.Clear()
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.prevPersonalFee)
                CryptoTMP.Append(a)
                CryptoTMP.Append(CInt(USR.Billing.prevPersonalFeeAlgoritm))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.prevPersonalFeePlaneDisable))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PersonalFeeAutomaticChanged))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.ProstoTV_UserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MegogoTV_UserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.ProstoTV_UserPassword) 'pass
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MegogoLogin)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MegogoPassword)
                ' Each user entry becomes "ID*Login*Password/\" in a single field. TQ is cleared
                ' right after it is appended.
                For Each gd In USR.Billing.ProstoUsers
                    TQ.Append(gd.ID & "*" & gd.Login & "*" & gd.Password & "/\")
                Next
                CryptoTMP.Append(a)
                CryptoTMP.Append(TQ)
                TQ.Clear()
                CryptoTMP.Append(a)
                For Each gd In USR.Billing.ProstoPlaylist
                    ' Playlist entries whose URL has 3 or fewer characters are skipped. Kept
                    ' entries are written as "ID**URL~~".
                    If gd.URL.Length > 3 Then
                        TQ.Append(gd.ID & "**" & gd.URL & "~~")
                    End If
                Next
                CryptoTMP.Append(TQ.ToString.TrimEnd("*"))
                TQ.Clear()
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.TelegramUserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.TelegramGoodUser))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PersonalFeeDayOfMonth)
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.StartedDate2))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.StopedDate2))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.DenyWEBaccess))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.PersonalFeeDayOfMonthChangeDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.StopedByDates))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.FriendlyAccessLastStarted))
                For Each gd In USR.Billing.FriendlyAccessStartLog
                    ' Only access start times whose age, counted from Now, is within MAX_STAT_DAYS
                    ' are kept. They are joined with ";" and the last ";" is trimmed. Older
                    ' entries stay on USR but are not written.
                    If (Now - gd).TotalDays <= Core_Base.MAX_STAT_DAYS Then TQ.Append(DateToBinary(gd) & ";")
                Next
                CryptoTMP.Append(a)
                CryptoTMP.Append(TQ.ToString.TrimEnd(";"))
                TQ.Clear()
                CryptoTMP.Append(a)
                ' This field is computed at write time by IsFriendlyAccess instead of being read
                ' from a stored property.
                CryptoTMP.Append(Int(Core_Base.IsFriendlyAccess(USR)))
                CryptoTMP.Append(a)
                ' LastConnected and LastDisconnected use UNIX time, while most other dates in this
                ' string use DateToBinary.
                CryptoTMP.Append(DateToUNIXtime(USR.Billing.LastConnected))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToUNIXtime(USR.Billing.LastDisconnected))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.ReLoginPAPhotspot))
                TQ.Length = 0
                ' Each IP and pool pair becomes "IP_INT~PoolGUID~ParentIPobj^". The trailing "^"
                ' is kept, and no Try guards this loop.
                For i = 0 To USR.Billing.IPandPool.Count - 1
                    Dim cc = USR.Billing.IPandPool(i)
                    TQ.Append(CStr(cc.IP_INT & "~" & cc.PoolGUID & "~" & cc.ParentIPobj & "^"))
                Next
                CryptoTMP.Append(a)
                CryptoTMP.Append(TQ)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.IPTVPORTAL_UserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.Sweet_UserID)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.IPTVPORTAL_UserLogin)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.IPTVPORTAL_UserPassword)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.RecomendedPay)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PersonalFeeDisableAtTariffChanged))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PersonalCreditDisableAtTariffChanged))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PaysCountInCurTariff)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.OfertaAccepted))
                CryptoTMP.Append(a)
                CryptoTMP.Append(CInt(USR.Billing.DelayedFeeBlockReason))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MoneyAccount)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Ind)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.MoneyBeforeSetAccount)
                TQ.Length = 0
                Try
                    ' Net activity days are written like the balance day lists, but with no IsAPI
                    ' or ForseSystemPayments condition.
                    For Each cc In USR.Billing.DaysInLastMonthWithNetActivity
                        TQ.Append(CStr(Core_Base.DaysToUNIXtime2018(cc)) & ",")
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                CryptoTMP.Append(a)
                CryptoTMP.Append(TQ.ToString.TrimEnd(","))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.SendToTelegram))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.ZajzevUploaded))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.Wink_UserName)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.Wink_OTTcode)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.PaysCountInCurTariff2)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.NoBalanceThisUser))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.PayWithAdminsChangeTarif2))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.NeedToUpdateRecomendations))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.PrevProcessedDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.LastFeeSize)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.LastFeeSize2)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.UserWithoutAutoWebEnter))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.OnlySMS))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.NextTariffAtPayTime))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.Billing.AfterBlockMonthPaymentNeeded))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastCheckReturnFromBlockTariff))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.LastPersonalFeeChanged))
                CryptoTMP.Append(a)
                CryptoTMP.Append(DateToBinary(USR.Billing.PersonalCreditChangedDate))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.FriendlyAccessPrevPeriod)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.Billing.LastFriendlyAccess)

                ' userMikroTikTraffic and NewServ are released here. They are not used again in
                ' this method.
                userMikroTikTraffic = Nothing
                NewServ = Nothing

            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            ' The encrypted password is also written as its own attribute, without the "#VP#"
            ' replacement. It comes before Billing, so both are attributes of the same open start
            ' tag.
            MyXML.WriteAttributeString("CryptoPass", Crp.Encrypt(USR.Autorize.Pass, False))
            MyXML.WriteAttributeString("Billing", CryptoTMP.ToString)
            'Billing /\
            '_____________________________________________________________________________________________________________________

            'MonthTrafLimits
            '_____________________________________________________________________________________________________________________
            Try
                ' Month limits start without a leading separator. Their WriteAttributeString is
                ' inside the Try, so if any field fails the whole attribute is omitted instead of
                ' being written partly.
                CryptoTMP = Nothing
                CryptoTMP = New Text.StringBuilder()
                CryptoTMP.Append(USR.MonthTrafLimits.MaxMonthTraffic)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.MinStepedPriority)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.MinStepedRx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.MinStepedTx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.StepPriority)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.StepRx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.StepTx)
                CryptoTMP.Append(a)
                ' Doubled separators keep empty slots around CurMonthStart so the flags and bonus
                ' fields that follow keep their positions.
                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.MonthTrafLimits.CurMonthStart))
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.MonthTrafLimits.ResetTrafficOn1stDayInMonth))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.MonthTrafLimits.BlockOnZero))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.MonthTrafLimits.TrafLimActive))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.BonusMonthTrafRx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.MonthTrafLimits.BonusMonthTrafTx)

                MyXML.WriteAttributeString("MonthTrafLimits", CryptoTMP.ToString)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try

            'DayTrafLimits
            '_____________________________________________________________________________________________________________________
            Try
                ' Day limits use the same layout as month limits, with CurDayMoney and
                ' CurDayFeeMoney where the month version has ResetTrafficOn1stDayInMonth. A
                ' failure drops the whole attribute.
                CryptoTMP = Nothing
                CryptoTMP = New Text.StringBuilder()
                CryptoTMP.Append(USR.DayTrafLimits.MaxDayTraffic)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.MinStepedPriority)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.MinStepedRx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.MinStepedTx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.StepPriority)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.StepRx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.StepTx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Core_Base.DateToBinary(USR.DayTrafLimits.CurDayStart))
                CryptoTMP.Append(a)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.CurDayMoney)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.CurDayFeeMoney)
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.DayTrafLimits.BlockOnZero))
                CryptoTMP.Append(a)
                CryptoTMP.Append(Int(USR.DayTrafLimits.TrafLimActive))
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.BonusDayTrafRx)
                CryptoTMP.Append(a)
                CryptoTMP.Append(USR.DayTrafLimits.BonusDayTrafTx)

                MyXML.WriteAttributeString("DayTrafLimits", CryptoTMP.ToString)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            'DayTrafLimits /\
            '_____________________________________________________________________________________________________________________
            CryptoTMP = Nothing
            ' PersonalInfo is only written when the caller asks for it. Most text fields pass
            ' through Crp.Encrypt, while Comments, the contract number, scan IDs, the raw address
            ' components, VAT and ZIP_CODE are appended as they are.
            If NeedPINFO Then
                '_____________________________________________________________________________________________________________________
                'PersonalInfo
                '_____________________________________________________________________________________________________________________
                Try
                    CryptoTMP = New Text.StringBuilder()
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Address, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.Comments)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.ICQ, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Mail, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.ContractWithoutPreffix)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Passport, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.MobileTel, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.HomeTel, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.BornIn, False))
                    CryptoTMP.Append(a)
                    ' The birth date is converted with DateToBinary first and then encrypted as a
                    ' string.
                    CryptoTMP.Append(Crp.Encrypt(CStr(Core_Base.DateToBinary(USR.PersonalInfo.BornDate)), False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Principal, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Bank, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.RS, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.KS, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.INN, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.KPP, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.BIK, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.OGRN, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Comments2, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Comments3, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Address2, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Skype, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Comments4, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Inform, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Inform2, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Company, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.PassportScanID)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.Address2ScanID)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.Name, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.SecondName, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.ThirdName, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(GetFilesStr(USR.PersonalInfo.UserFiles))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.PassportVidan, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(CStr(Core_Base.DateToBinary(USR.PersonalInfo.PassportDate)), False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.PassportCode, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.PassportSeria, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.PassportNumber, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.LS, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.LegalAddress, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.MailingAddress, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.BillingAddress, False))
                    CryptoTMP.Append(a)
                    ' AddressComponents(0) to (6) are written as they are. The
                    ' AddressComponentsStr values appended later, in the loop at 1049, are
                    ' encrypted.
                    CryptoTMP.Append(USR.PersonalInfo.AddressComponents(0))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.AddressComponents(1))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.AddressComponents(2))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.AddressComponents(3))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.AddressComponents(4))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.AddressComponents(5))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.AddressComponents(6))
                    Dim uk = New Text.StringBuilder
                    ' Custom fields are written in reverse list order, last field first. Each one
                    ' becomes "FieldGUID~~value/\".
                    For i As Integer = USR.PersonalInfo.Fields.Count - 1 To 0 Step -1
                        Try
                            Dim cr = USR.PersonalInfo.Fields(i)
                            Dim rez As String = ""
                            If cr.FieldType = Core_Base.FieldTypeInfo.TextValue Or cr.FieldType = Core_Base.FieldTypeInfo.ListValue Or cr.FieldType = Core_Base.FieldTypeInfo.GPS_Coords Or cr.FieldType = Core_Base.FieldTypeInfo.IP_Address Or cr.FieldType = Core_Base.FieldTypeInfo.MAC_Address Then
                                rez = Crp.Encrypt(CStr(cr.FieldValue), False)
                            ElseIf cr.FieldType = Core_Base.FieldTypeInfo.NumValue Then
                                rez = Crp.Encrypt(CStr(cr.FieldValue), False)
                            ElseIf cr.FieldType = Core_Base.FieldTypeInfo.DateValue Then
                                ' A date field whose value is not a date is skipped entirely, so
                                ' neither its GUID nor a value is written. Other types that
                                ' produce no value still write their GUID with an empty value.
                                If IsDate(cr.FieldValue) Then
                                    rez = Crp.Encrypt(CStr(Core_Base.DateToBinary(CDate(cr.FieldValue))), False)
                                Else
                                    Continue For
                                End If
                            ElseIf cr.FieldType = Core_Base.FieldTypeInfo.Master Then
                                ' Array values are joined with "||" before encryption. That "||"
                                ' ends up inside the encrypted text rather than in the outer
                                ' string.
                                If IsArray(cr.FieldValue) Then
                                    Dim a1 As New Text.StringBuilder
                                    Dim _to As Integer = cr.FieldValue.Length - 1
                                    For i1 As Integer = 0 To _to
                                        If i1 > 0 Then a1.Append("||")
                                        a1.Append(cr.FieldValue(i1))
                                    Next
                                    rez = Crp.Encrypt(a1.ToString(), False)
                                    a1.Clear() : a1 = Nothing
                                End If
                            ElseIf cr.FieldType = Core_Base.FieldTypeInfo.FlagValue Then
                                rez = Crp.Encrypt(CStr(Int(cr.FieldValue)), False)
                            ElseIf cr.FieldType = Core_Base.FieldTypeInfo.Speed Then
                                ' Speed and traffic fields are written as plain "||"-joined values
                                ' without encryption. Speed gives two DateToBinary dates and four
                                ' numbers. Traffic gives six counters.
                                Dim hm = cr.SpeedField
                                rez = DateToBinary(hm.RxDate) & "||" & DateToBinary(hm.TxDate) & "||" & hm.RxTraf & "||" & hm.TxTraf & "||" & hm.CurRx & "||" & hm.CurTx
                            ElseIf cr.FieldType = Core_Base.FieldTypeInfo.Traffic Then
                                Dim hm = cr.TrafField
                                rez = hm.CurDayTraffic & "||" & hm.CurDayTrafficOut & "||" & hm.CurMonthTraffic & "||" & hm.CurMonthTrafficOut & "||" & hm.Traffic & "||" & hm.TrafficOut
                            ElseIf cr.FieldType = Core_Base.FieldTypeInfo.File Or cr.FieldType = Core_Base.FieldTypeInfo.Stock Then
                                If IsArray(cr.FieldValue) Then
                                    Dim a1 As New Text.StringBuilder
                                    Dim _to As Integer = cr.FieldValue.Length - 1
                                    For i1 As Integer = 0 To _to
                                        If i1 > 0 Then a1.Append("||")
                                        a1.Append(cr.FieldValue(i1))
                                    Next
                                    rez = Crp.Encrypt(a1.ToString(), False)
                                    a1.Clear() : a1 = Nothing
                                End If
                            End If
                            ' Any "/\" in the value is replaced by "#SPR#" so it cannot be
                            ' mistaken for the end of a field record.
                            uk.Append(CStr(cr.FieldGUID) & "~~" & rez.Replace("/\", "#SPR#") & "/\")
                        Catch ex As Exception
                            Core_Base.ErrorToLog(ex)
                        End Try
                    Next
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(uk)
                    uk.Clear()
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.ShortAddress, False))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.ContactPerson, False))
                    ' The seven address component strings are each encrypted and added as separate
                    ' fields, in order, after the contact person.
                    For i As Integer = 0 To 6
                        CryptoTMP.Append(a)
                        CryptoTMP.Append(Crp.Encrypt(USR.PersonalInfo.AddressComponentsStr(i), False))
                    Next
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.VAT)
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(Int(USR.PersonalInfo.UseBaseVAT))
                    CryptoTMP.Append(a)
                    CryptoTMP.Append(USR.PersonalInfo.ZIP_CODE)
                    MyXML.WriteAttributeString("PersonalInfo", CryptoTMP.ToString())
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

            End If
            'PersonalInfo /\
            '_____________________________________________________________________________________________________________________
            Try
                CryptoTMP = Nothing
                CryptoTMP = New Text.StringBuilder()
                ' Each time billing entry gets "/\" appended. The attribute is written only if the
                ' text is longer than 3 characters, so a single "a/\" is dropped while "ab/\" is
                ' kept.
                If Not IsNothing(USR.Billing.TimeBilling.TimeBillingData) Then
                    For Each gd In USR.Billing.TimeBilling.TimeBillingData
                        CryptoTMP.Append(gd & "/\")
                    Next
                    ' Mid removes the last two characters, the final "/\". For example "x/\y/\"
                    ' becomes "x/\y".
                    If CryptoTMP.ToString.Length > 3 Then MyXML.WriteAttributeString("TimeBillingData", Mid(CryptoTMP.ToString, 1, CryptoTMP.Length - 2))
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            curServ = Nothing


            ' This closes UserItem. The raw newline after it separates successive users in the
            ' output text.
            MyXML.WriteEndElement()
            MyXML.WriteRaw(Core_Base.NewLineConst)

        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
