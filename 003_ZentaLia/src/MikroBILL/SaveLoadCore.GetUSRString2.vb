Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports MikroTikAPI

Namespace ZentaLia
#Disable Warning IDE1006 ' Naming Styles
Partial Class SaveLoadCore
#Enable Warning IDE1006 ' Naming Styles


    ''' <summary>
    ''' USR is the user being written and MyXML the writer that receives the element. NeedPINFO adds
    ''' the PersonalInfo attribute. IsAPI fills the current-speed and tariff-name slots and skips
    ''' the day lists. ForseSystemPayments also writes scheduled system payments that are not marked
    ''' Changed. The element is opened with WriteStartElement, so MyXML must be at a point where a
    ''' child element may start.
    ''' </summary>
    Public Sub GetUSRString2(ByVal USR As User, ByVal MyXML As XmlTextWriter, ByVal NeedPINFO As Boolean, ByVal IsAPI As Boolean, ForseSystemPayments As Boolean)
        ' Any exception not caught by an inner block is logged here, and the method returns
        ' without rethrowing, so the caller gets no sign that a user was written only in part.
        Try
            MyXML.WriteStartElement("UserItem")

            ' Top-level field separator for every attribute. Nested values use other delimiters,
            ' and values that could contain "|" are escaped or stripped before they are appended,
            ' so splitting on "||" returns the fields in order.
            Dim Sep As String = "||"

            ' Built before the Autorize section but appended later in the Billing string. Holding
            ' one record per current service, it has to be complete before the Billing section
            ' starts.
            Dim ServicesStr As New System.Text.StringBuilder

            ' Holds only the services that carry a personal-fee algorithm. It is appended near the
            ' end of the Billing string.
            Dim PersonalFeeStr As New System.Text.StringBuilder

            For i = 0 To USR.Billing.CurServices.Count - 1
                ' Each service has its own Try, so a bad service is logged and only its record is
                ' missing; the loop goes on with the next index.
                Try
                    Dim CurServ As CurServiceInfo = USR.Billing.CurServices(i)

                    ' A null slot in CurServices is skipped silently and leaves no record at all,
                    ' not even an empty one.
                    If Not IsNothing(CurServ) Then
                        ServicesStr.Append(CurServ.DstGUID & "/*" & DateToBinary(CurServ.LastFeeDate) & "/*" & CurServ.PlanedState & "/*" &
                                           CurServ.CurPays & "/*/*" & DateToBinary(CurServ.StartDate) & "/*" &
                                           Math.Round(CurServ.PersonalFee, 2, MidpointRounding.AwayFromZero) & "/*" & CurServ.PersonalFeeAlgoritm & "/*" &
                                           Int(CurServ.PersonalFeePlaneDisable) & "/*" & DateToBinary(CurServ.PersonalFeeDisableTime) & "/*" &
                                           Int(CurServ.BlockedWithNoMoney) & "/*" & Int(CurServ.MinusOnPrevPay) & "/*" & CurServ.Tag & "/*" & Int(CurServ.PersonalFeeDisableAtTariffChanged) & "/*" & CurServ.StockMultiplier & "/\")

                        ' Services whose algorithm is None add nothing here. Each of the others
                        ' adds "DstGUID~fee~algorithm~disableFlag~disableTime*", with the same
                        ' rounded fee as the full record above.
                        If Not CurServ.PersonalFeeAlgoritm = PersonalFeeAlgoritmEnum.None Then
                            PersonalFeeStr.Append(CurServ.DstGUID & "~" & Math.Round(CurServ.PersonalFee, 2, MidpointRounding.AwayFromZero) & "~" & CurServ.PersonalFeeAlgoritm & "~" & Int(CurServ.PersonalFeePlaneDisable) & "~" & DateToBinary(CurServ.PersonalFeeDisableTime) & "*")
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

            ' Declared outside the Try blocks because the code after each block reads it to write
            ' the attribute. The same variable is reset and reused for every later section.
            Dim sbuilder As System.Text.StringBuilder

            Try
                sbuilder = New System.Text.StringBuilder
                sbuilder.Length = 0

                ' First Autorize field. From here on, every value is preceded or followed by Sep
                ' so a reader can address fields by index.
                sbuilder.Append(USR.Autorize.Client)  '1

                sbuilder.Append(Sep)

                ' When Date1 is not a valid date, nothing is written, but the separator below
                ' still marks the empty slot.
                If IsDate(USR.Autorize.Date1) Then sbuilder.Append(DateToBinary(USR.Autorize.Date1))

                sbuilder.Append(Sep)

                ' Date2 gets the same IsDate check. Its year is also tested: if the year's digits
                ' contain "999", as in 9999, the date is replaced by Date.MaxValue before it is
                ' encoded.
                If IsDate(USR.Autorize.Date2) Then
                    Dim date2 As Date = USR.Autorize.Date2
                    If date2.Year.ToString.Contains(999) Then date2 = Date.MaxValue
                    sbuilder.Append(DateToBinary(date2))
                End If

                sbuilder.Append(Sep)

                sbuilder.Append(Int(USR.Autorize.Enabled))

                sbuilder.Append(Sep)

                ' Nine parallel builders, one per address property, all filled in the same order,
                ' so the n-th entry in each list belongs to the same address. VB names are
                ' case-insensitive, so str8 and Str8 (and the other pairs) are one variable.
                Dim str1 As System.Text.StringBuilder = New System.Text.StringBuilder

                Dim str3 As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim str4 As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim str5 As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim str6 As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim Str8 As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim Str9 As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim Str10 As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim Str11 As System.Text.StringBuilder = New System.Text.StringBuilder

                Dim Use_IP_MAC_Info As New List(Of Settings.IP_MAC_Info)

                ' Takes a snapshot under the lock so the per-address lists below all see the same
                ' entries.
                SyncLock USR.Autorize.IP_MAC
                    Use_IP_MAC_Info.AddRange(USR.Autorize.IP_MAC)
                End SyncLock

                ' Runs to Count - 2 so every address except the last gets a trailing ";". The last
                ' one is added below without it. With three addresses the IP list comes out as
                ' "ip0;ip1;ip2". With zero or one address this loop does nothing.
                For i = 0 To Use_IP_MAC_Info.Count - 2

                    Try
                        Dim USR_IP_MAC_i As Settings.IP_MAC_Info = Use_IP_MAC_Info(i)

                        str1.Append(USR_IP_MAC_i.RealIP & ";")  '2

                        str3.Append(USR_IP_MAC_i.MAC & ";")

                        str4.Append(DateToBinary(USR_IP_MAC_i.CreationDate) & ";")

                        str5.Append(USR_IP_MAC_i.Comment & ";")

                        str6.Append(USR_IP_MAC_i.Acc_index & ";")

                        str8.Append(DateToBinary(USR_IP_MAC_i.LastActiveTime) & ";")
                        str9.Append(USR_IP_MAC_i.GUID & ";")
                        Str10.Append(Int(USR_IP_MAC_i.IsWhiteIP) & ";")
                        str11.Append(USR_IP_MAC_i.CallerID & ";")
                    Catch ex As Exception
                        ' A failing address is logged and the loop continues. Any builders already
                        ' appended for that index keep their value, and the rest miss it.
                        ErrorToLog(ex, "", True)
                    End Try

                Next

                ' Equivalent to Count > 0. For an empty snapshot all nine lists stay empty
                ' strings.
                If Use_IP_MAC_Info.Count - 1 > -1 Then

                    Try
                        Dim USR_IP_MAC_i As Settings.IP_MAC_Info = Use_IP_MAC_Info(Use_IP_MAC_Info.Count - 1)

                        str1.Append(USR_IP_MAC_i.RealIP)
                        str3.Append(USR_IP_MAC_i.MAC)
                        str4.Append(DateToBinary(USR_IP_MAC_i.CreationDate))
                        str5.Append(USR_IP_MAC_i.Comment)
                        str6.Append(USR_IP_MAC_i.Acc_index)
                        Str8.Append(DateToBinary(USR_IP_MAC_i.LastActiveTime))
                        Str9.Append(USR_IP_MAC_i.GUID)
                        Str10.Append(Int(USR_IP_MAC_i.IsWhiteIP))
                        str11.Append(USR_IP_MAC_i.CallerID)
                    Catch ex As Exception
                        ErrorToLog(ex, "", True)
                    End Try

                End If

                ' The IP list goes into the Autorize string here. The trailing numbers in these
                ' comments are slot labels for the fields.
                sbuilder.Append(str1.ToString) '28 

                sbuilder.Append(Sep)  'delim

                sbuilder.Append(USR.Autorize.Login) '29

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(str3.ToString) '30

                sbuilder.Append(Sep)  'delim
                ' An empty value is appended so this slot still exists in the layout.
                sbuilder.Append("")  '31

                sbuilder.Append(Sep)  'delim

                sbuilder.Append(USR.Autorize.DialInName)    '32

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Autorize.PrevIP)   '33

                ' Three separators in a row leave two empty fields between PrevIP and
                ' InterfaseName.
                sbuilder.Append(Sep)  'delim

                sbuilder.Append(Sep)  'delim

                sbuilder.Append(Sep)  'delim

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Autorize.InterfaseName)  '34

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.ActiveState.LastActiveTraffic)  '35

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.ActiveState.LastActiveTime)) '36

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Autorize.IgnoreARP_IP))  '37

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Autorize.ShortGUID)

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.ActiveState.WebAutorized))  '38

                sbuilder.Append(Sep)   'delim
                ' Queued messages are joined with "/\". An empty queue gives an empty field.
                sbuilder.Append(Join(USR.ActiveState.MSGtoSend.ToArray, "/\"))  '39

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.ActiveState.TIClientGUID)

                sbuilder.Append(Sep)  'delim

                ' Comments for all addresses, joined with ";" in snapshot order.
                sbuilder.Append(str5)  '40 Comment

                sbuilder.Append(Sep)  'delim

                Dim StrCreds As New System.Text.StringBuilder

                ' Starts at index 1, so the first address's AdditionalCrendential is never
                ' written. Each entry is "login**encryptedPass/|\". In the encrypted password
                ' every "|" is replaced by "#VP#" so it cannot be mistaken for the "||" field
                ' separator.
                For i = 1 To Use_IP_MAC_Info.Count - 1      '60
                    Try
                        Dim USR_IP_MAC_i_AC As Settings.AddCred_Info = Use_IP_MAC_Info(i).AdditionalCrendential

                        StrCreds.Append(USR_IP_MAC_i_AC.Login & "**" & Crp.Encrypt(USR_IP_MAC_i_AC.Pass).Replace("|", "#VP#") & "/|\")

                    Catch ex As Exception
                        ' A failed credential is logged and dropped. The remaining entries still
                        ' follow in order.
                        ErrorToLog(ex)
                    End Try

                Next

                sbuilder.Append(StrCreds.ToString)

                sbuilder.Append(Sep)  'delim

                ' The builder is replaced, not cleared, before it is reused for the PPP IP list.
                StrCreds = New System.Text.StringBuilder

                ' Index of the last address. The loop uses it to put "~" between entries only, so
                ' two addresses give "ip0~ip1" with no trailing "~".
                Dim Until2 As Integer = Use_IP_MAC_Info.Count - 1

                For i = 0 To Until2    '61 для каждой заданной маки свой IP (для ручного аккаунтинга)

                    Try
                        Dim USR_IP_MAC_i As Settings.IP_MAC_Info = Use_IP_MAC_Info(i)

                        StrCreds.Append(USR_IP_MAC_i.PPP_IP & If(i < Until2, "~", ""))

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                Next

                sbuilder.Append(StrCreds.ToString)

                sbuilder.Append(Sep)  'delim
                ' From here the Autorize string continues with billing activity time, account
                ' indexes, creation and last-active dates, each as one ";"-joined list from the
                ' snapshot.
                sbuilder.Append(DateToBinary(USR.Billing.LastActiveTime2))
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(str6) '54
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Autorize.Accs)

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(str4) '55

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Str8)

                sbuilder.Append(Sep)  'delim
                ' Every "||" is removed from the host name so a reported name cannot add a field
                ' to the record.
                sbuilder.Append(USR.ActiveState.HostName.Replace("||", ""))   '62

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.ActiveState.DetailViewEnabled)) '63

                sbuilder.Append(Sep)   'delim

                sbuilder.Append(USR.Autorize.ShortGUID2)

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Autorize.HotSpot))  '64

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.Connected))  '65

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Autorize.DialInName)    '66

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.ActiveState.SingleMACimport))   '67

                sbuilder.Append(Sep)  'delim
                ' GUIDs of all addresses, joined with ";" like the other per-address lists.
                sbuilder.Append(Str9)   '68

                sbuilder.Append(Sep)  'delim
                ' Strips any trailing ";", which would only be left if appending the last address
                ' failed after earlier entries had added theirs.
                sbuilder.Append(Str10.ToString.TrimEnd(";"))   '69

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(str11.ToString)
            Catch ex As Exception
                ' On failure the builder holds whatever was appended before the exception, and
                ' that partial string is still written as the Autorize attribute below.
                ErrorToLog(ex)
            End Try

            '###############################################################################################################################
            MyXML.WriteAttributeString("Autorize", sbuilder.ToString)
            ' The Billing record starts with Sep, so its first field is always empty and its first
            ' value (Money) sits at index 1 after splitting.
            Try
                sbuilder = Nothing
                sbuilder = New System.Text.StringBuilder

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.Money) '1

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.Priority) '2

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.StatusON)) '3

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.TopRx) '4

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.TopTx) '5

                sbuilder.Append(Sep)   'delim

                Dim Str13 As New System.Text.StringBuilder

                ' Reads the live USR.Autorize.IP_MAC list rather than the snapshot taken for the
                ' Autorize section. The loop puts "~" only between values, so traffic values 10
                ' and 20 give "10~20".
                For i = 0 To USR.Autorize.IP_MAC.Count - 1
                    Try
                        ' IIf evaluates both branches, but both are plain strings here. The prefix
                        ' depends only on whether anything is already in Str13.
                        Str13.Append(IIf(Str13.ToString.Length > 0, "~", "") & USR.Autorize.IP_MAC(i).Traffic)

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next

                sbuilder.Append(Str13.ToString)    '6
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.UseTimeBilling)) '7

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.BurstProz)  '8

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.BurstTime) '9

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.SMSFirstSend_ByDays)) '10

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Int(USR.Billing.SMSSecondSend_ByDays))    '11

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.PrevConnectionEstablishedAt)) '12   
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.ConnectionEstablishedAt)) '13 

                ' The doubled separator leaves an empty field before FeeDate.
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.FeeDate))

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastSMSWillBeSended)) '16

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.NoSendSMMore)) '17 

                sbuilder.Append(Sep)  'delim
                ' This slot always holds an empty string.
                sbuilder.Append("") '18

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MTstatusON)

                sbuilder.Append(Sep)  'delim
                ' Outgoing traffic per address, built the same way as Str13 so index n in both
                ' lists refers to the same address.
                Dim Str14 As New System.Text.StringBuilder
                For i = 0 To USR.Autorize.IP_MAC.Count - 1
                    Try
                        Str14.Append(IIf(Str14.ToString.Length > 0, "~", "") & USR.Autorize.IP_MAC(i).TrafficOut)

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next
                sbuilder.Append(Str14.ToString) '19
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.SpentMoney)  '20
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.TurboStartIn))    '21
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.SpentMoneyByTrafficAtDay)    '22
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.DelayedPayStartIn))    '23
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.DelayedPayPrevSize)    '24
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.DelayedPayPrevSizeDays)    '25
                sbuilder.Append(Sep)  'delim

                Dim Str7 As String = ""

                ' Copies the LAN list before iterating and writes each entry as
                ' "ParentTik*DstInterface/\". An empty list gives an empty field.
                Dim LastLANsINFO As New List(Of User.BillingInfo.LansAndTiks)
                LastLANsINFO.AddRange(USR.Billing.LanFromBallance)
                For Each c In LastLANsINFO
                    Str7 = Str7 & c.ParentTik & "*" & c.DstInterface & "/\"
                Next

                sbuilder.Append(Str7)    '25
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PayMoneysAfterDelayedFee) '26

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PayDaysAfterDelayedFee)    '27

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PrevMoney) '28

                sbuilder.Append(Sep)  'delim
                ' Two slots are always written as 0.
                sbuilder.Append(0)    '29
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(0)    '30
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.CurrTarifActivated))
                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.Billing.NextTarif)  '31

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(DateToBinary(USR.Billing.NextTarifChangeDate))   '32

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.AdminsTarifChanged))

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Int(USR.Billing.PayWithAdminsChangeTarif))   '33

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.AutoPromisePay))    '34
                sbuilder.Append(Sep)  'delim

                ' The service records collected at the top of the method go in here, one
                ' "/\"-closed record per non-null service.
                sbuilder.Append(ServicesStr) '37

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.DelayedPayPrevStart)) '38

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastCashAdd)) '39

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastPayInCurMonth))  '40

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.DaysInLastMonthWithNegativeBallance) '41

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.CurrMonthOnNegativeBallance))   '42

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.CreationDate)) '43

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MoneyPrevSMSsend)    '44

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PaysInCurMonth) '45

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.FixedMAC)) '46

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Int(USR.Billing.DropStaticMAC))    '47

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.DropDynamicMAC))    '48

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing._PrevTarifGUID)

                sbuilder.Append(Sep)  'delim

                ' Side effect: an archived tariff with no ArchivedDate gets Now stored on the
                ' user, so the first save after archiving fixes the date and later saves repeat
                ' it.
                If USR.Billing.Tarif.Archive Then

                    If USR.Billing.ArchivedDate = Nothing Then USR.Billing.ArchivedDate = Now

                End If

                ' Only archived tariffs write their archive date. Any other tariff writes
                ' Date.MinValue, whatever ArchivedDate holds.
                sbuilder.Append(DateToBinary(If(USR.Billing.Tarif.Archive, USR.Billing.ArchivedDate, Date.MinValue)))
                sbuilder.Append(Sep)  'delim

                sbuilder.Append(USR.Billing.MinusOnPrevPay) '55

                sbuilder.Append(Sep)  'delim

                Dim USRTrfStr As New System.Text.StringBuilder
                ' Each Mikrotik traffic entry adds "TikGUID~Rx~Tx~", including a trailing "~". A
                ' reader has to take the values in groups of three.
                For i = 0 To USR.Billing.UserMikrotikTraffic.Count - 1

                    Try
                        USRTrfStr.Append(USR.Billing.UserMikrotikTraffic(i).TikGUID & "~")

                        USRTrfStr.Append(USR.Billing.UserMikrotikTraffic(i).Rx & "~")

                        USRTrfStr.Append(USR.Billing.UserMikrotikTraffic(i).Tx & "~")

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                Next

                sbuilder.Append(USRTrfStr.ToString) '56

                sbuilder.Append(Sep)  'delim
                ' The group GUID is written only if the group has a non-empty name. Otherwise the
                ' slot holds 0.
                sbuilder.Append(IIf(USR.Billing.Group.Name.Length > 0, USR.Billing.Group.GUID, 0)) '57

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PersonalCredit) '58

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.FeeTime))  '59

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PersonalFee)    '60

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.Billing.MasterGUID)

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.BlockedAfterPay)) '61

                ' Three separators in a row leave two empty fields after BlockedAfterPay.
                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Sep)  'delim

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.ReservationStart)) '64

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.ReservationNextState)  '65

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.ReservationChangeTime))   '66
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PersonalFeeAlgoritm)
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PersonalCreditAlgoritm)


                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastSMSSendAction))

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.DelayedFeeLen)  '69

                sbuilder.Append(Sep)   'delim

                sbuilder.Append(USR.Billing.TurboLen)   '70

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Int(USR.Billing.MinusOnPrevPay))    '70
                sbuilder.Append(Sep)  'delim

                sbuilder.Append(DateToBinary(USR.Billing.StopedDate))   '74

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.UsePersonalGuarantieedSpeed)) '75

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Int(USR.Billing.PersonalGuarantieedSpeed))    '76

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PersonalGuarantieedType)    '77

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.Tarif.GUID)    '78

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.TurboGUID) '79

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.DelayedFeeGUID)    '80

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.ReservingParentGUID)    '81 

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.NextReservationGUID)    '82

                sbuilder.Append(Sep)  'delim

                sbuilder.Append(USR.Billing.DelayedTurboPay)    '83
                ' Four "~"-joined lists with the current day's and month's in and out traffic per
                ' address, again read from the live IP_MAC list.
                Dim StrD1 As New Text.StringBuilder("")
                Dim StrD2 As New Text.StringBuilder("")
                Dim StrD3 As New Text.StringBuilder("")
                Dim StrD4 As New Text.StringBuilder("")
                ' One Try covers the whole loop, so an exception on one address logs once and
                ' leaves the rest of the addresses out of all four lists.
                Try
                    For i = 0 To USR.Autorize.IP_MAC.Count - 1
                        Dim UST_MAC = USR.Autorize.IP_MAC(i)


                        StrD1.Append(IIf(StrD1.ToString.Length > 0, "~", "") & UST_MAC.CurDayTraffic)
                        StrD2.Append(IIf(StrD2.ToString.Length > 0, "~", "") & UST_MAC.CurDayTrafficOut)
                        StrD3.Append(IIf(StrD3.ToString.Length > 0, "~", "") & UST_MAC.CurMonthTraffic)
                        StrD4.Append(IIf(StrD4.ToString.Length > 0, "~", "") & UST_MAC.CurMonthTrafficOut)

                    Next

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try


                sbuilder.Append(Sep)  'delim
                sbuilder.Append(StrD1.ToString) '84

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(StrD2.ToString)    '85

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(StrD3.ToString)    '86

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(StrD4.ToString)    '87

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.DaysInLastMonthWithReservation)    '88

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.CurrMonthOnReservation))  '89

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastFeeProcessed))    '90

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.FirstSMSConnect) '91

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.UsePersonalSpeed)) '92

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.RemovedDate)) '94

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.Billing.PrevDelayedFeeCost) '95
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PayedAfterDelayedFee)    '96

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Int(USR.Billing.MovedOnBlockTarif))    '97

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.NeedToPayAndNoMoney))    '98
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PayAfterPromisedPayment)  '99

                sbuilder.Append(Sep)  'delim
                ' The value is written before the adjustment below. If DelayedPayPrevSize2 is 100
                ' and DelayedPayPrevSize is 150.456, this save writes 100 and the user then holds
                ' 150.46, which the next save writes.
                sbuilder.Append(USR.Billing.DelayedPayPrevSize2)    '100
                If USR.Billing.DelayedPayPrevSize2 < USR.Billing.DelayedPayPrevSize Then _
                             USR.Billing.DelayedPayPrevSize2 = Math.Round(USR.Billing.DelayedPayPrevSize, 2, MidpointRounding.AwayFromZero)


                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.Billing.DelayedFeeClosedAt)    '101
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.ActiveState.DaysToStop3)  '102

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastDelayedFeeTime))  '103


                Dim str_ScheduledPayings As New System.Text.StringBuilder
                For i = 0 To USR.Billing.ScheduledPaying.Count - 1

                    Try

                        Dim SP_Info = USR.Billing.ScheduledPaying(i)

                        If Not IsNothing(SP_Info) Then

                            With SP_Info

                                ' A non-system payment is always written. A system payment is
                                ' written only if Changed is set or the caller passed
                                ' ForseSystemPayments.
                                Dim ContinueProc As Boolean = False

                                If Not .IsSystemPayment Then : ContinueProc = True
                                Else
                                    If .Changed Then : ContinueProc = True
                                    Else
                                        If ForseSystemPayments Then : ContinueProc = True
                                        End If
                                    End If
                                End If

                                If ContinueProc Then str_ScheduledPayings.Append(DateToUNIXtime(.PayDate) & "**" & .PaySize & "**" & .Comment & "**" &
                                 .GUID & "**" & .PeriodType & "**" & Int(.IsSystemPayment) & "**" & .DstGUID & "**" & .PrevGUID & "**" & .SystemPayInitializer & "**" & .SystemPayAction & "**" &
                                 Int(.Part) & "**" & Int(.Changed) & "**" & Int(.ThisIsPersonalFee) & "**" & Int(.Locked) & "/*\")

                            End With

                        End If

                    Catch ex As Exception
                        ' A failing payment is logged and left out. The others keep their order.
                        ErrorToLog(ex)
                    End Try

                Next

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(str_ScheduledPayings)
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.DelayedFeeAlreadyPayed))

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.ActiveState.StatusGUID)
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing._PrevGroupGUID)

                sbuilder.Append(Sep)   'delim

                ' Both branches add seven slots, so the fields after this block sit at the same
                ' index either way. An API call fills them with current and set speeds, the next
                ' tariff's name, the group name and DaysToStop3. Otherwise they are empty.
                If IsAPI Then

                    sbuilder.Append(USR.ActiveState.CurRx)
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.ActiveState.CurTx)
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.Billing.SetRx)
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.Billing.SetTx)
                    ' If no tariff matches NextTarif the lookup result is Nothing, and the name
                    ' slot is left empty instead of failing.
                    Dim B2 = FindTarifIndexFromGUID(USR.Billing.NextTarif)
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(If(Not IsNothing(B2), B2.Name, ""))
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.Billing.Group.Name)
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.ActiveState.DaysToStop3)
                    sbuilder.Append(Sep)   'delim

                Else

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Sep)   'delim

                    sbuilder.Append(Sep)   'delim

                End If

                ' The password is encrypted and every "|" in the result is escaped as "#VP#", the
                ' same way as the per-address credentials, so it cannot split the record.
                sbuilder.Append(Crp.Encrypt(USR.Autorize.Pass).Replace("|", "#VP#"))   '354

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Int(USR.Billing.BlockedAfterPay2)) '355

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(DateToBinary(USR.Billing.StartDate)) '356

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MinusOnTarifGUID) '357

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PrevMyCredit) '358

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastFeeWriteOff)) '359

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastFeeWriteOff2)) '360

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.ChangeTariffInitiator) '361

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.StartMeAt1St)) '362

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.StartMeAt1StDate)) '363

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.SmotreshkaUserID) '364

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.SmotreshkaLogin) '365

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PayDateChangedAfterMinus)) '366

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PersonalFeePlaneDisable)) '367

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.PersonalFeeDisableTime)) '368

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PersonalCreditPlaneDisable)) '369

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.PersonalCreditDisableTime)) '368

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PaysInPrevMonth) '369

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastPromisePayEnded)) '370

                sbuilder.Append(Sep)  'delim
                ' Previous LAN assignments use the same "ParentTik*DstInterface/\" form as the
                ' current list written earlier.
                Dim LastLANsINFO_0 As New List(Of User.BillingInfo.LansAndTiks)
                Dim Str_LANsPREV As String = ""
                LastLANsINFO_0.AddRange(USR.Billing.PrevLanFromBallance)
                For Each c In LastLANsINFO_0
                    Str_LANsPREV = Str_LANsPREV & c.ParentTik & "*" & c.DstInterface & "/\"
                Next
                sbuilder.Append(Str_LANsPREV) '371

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.AgentLastConnectionTime)) '372
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.WebAuthStarted)) '373
                sbuilder.Append(Sep)  'delim

                sbuilder.Append(USR.Billing.SyncMacAndIP) '374
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.SyncMacAndIP_Adr) '375
                sbuilder.Append(Sep)  'delim
                ' Activity GUIDs are joined with "*", and the trailing "*" is trimmed, so GUIDs 5
                ' and 7 give "5*7".
                Dim str_ActivityTiks As String = ""
                Dim LasLastActivityTiksGUID As New List(Of Long)
                LasLastActivityTiksGUID.AddRange(USR.ActiveState.LastActivityTiksGUID)
                For Each c In LasLastActivityTiksGUID
                    str_ActivityTiks = str_ActivityTiks & c & "*"
                Next

                sbuilder.Append(str_ActivityTiks.TrimEnd("*")) '376

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.ChangeTarifDate)) '377

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.BlockedWithNoMoney))

                Dim DaysWithMinus As New StringBuilder

                Try
                    ' The negative-balance days are listed only on a full save, when neither IsAPI
                    ' nor ForseSystemPayments is set. Otherwise the slot is written empty. Each
                    ' day is converted with DaysToUNIXtime2018 and the values are joined by
                    ' commas.
                    If Not IsAPI And Not ForseSystemPayments Then 'только при полном сохранении
                        For Each d In USR.Billing.DaysInLastMonthWithNegativeBallance2
                            DaysWithMinus.Append(DaysToUNIXtime2018(d) & ",")
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(DaysWithMinus.ToString.TrimEnd(","))
                ' The builder is cleared before its contents are appended again, so the next slot
                ' is always written empty.
                DaysWithMinus.Clear()
                sbuilder.Append(Sep)   'delim
                sbuilder.Append(DaysWithMinus.ToString.TrimEnd(",")) '378

                DaysWithMinus.Clear()

                ' Positive-balance days follow the same full-save-only rule and encoding, reusing
                ' the same builder.
                Try
                    If Not IsAPI And Not ForseSystemPayments Then 'только при полном сохранении
                        For Each d In USR.Billing.DaysInLastMonthWithPositiveBallance2
                            DaysWithMinus.Append(DaysToUNIXtime2018(d) & ",")
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(DaysWithMinus.ToString.TrimEnd(",")) '379
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PersonalFeeWithServices)) '380
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.RealDelayedPayPrevStart)) '381
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PaymentMinutes) '382
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.PrevChangeTarifDate)) '383
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.SmotreshkaPass) '384
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.AdrCoords) '385
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.OmegaTVUserID) '386
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.OmegaTVStatusON)) '387
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.OmegaTVactivationCode) '388
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.OmegaTVlastRetrActivationCode)) '389
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.TV24hUserID) '390
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.TV24hStatusON)) '391
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.TV24hLogin) '392
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.UserWithoutDelayedFee)) '393
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.TrinitY_UserID) '394
                sbuilder.Append(Sep)  'delim
                sbuilder.Append("") '395
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.SetCreditCashierGUID) '396

                ' The traffic builder is reused for early-activated services, joined with a single
                ' "|" and with the final one trimmed.
                USRTrfStr.Clear()

                For Each Tar In USR.Billing.EarlyActivatedServices
                    USRTrfStr.Append(Tar & "|")
                Next

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USRTrfStr.ToString.TrimEnd("|")) '397

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.SMSFirstSend_ByMoney)) '398
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.SMSSecondSend_ByMoney)) '399
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.BlockReason) '400
                sbuilder.Append(Sep)  'delim
                ' Personal-fee entries collected at the top of the method, "*"-terminated records
                ' of "~"-separated values.
                sbuilder.Append(PersonalFeeStr.ToString) '401
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.HotSpotIP) '402
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.WAN_Interface) '403
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.NoReadDBmoneyOnStartup)) '404
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.OmegaTVplaylistURL) '405
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.UserSideID) '406
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastPortPayDate))
                sbuilder.Append(Sep)  'delim
                ' Setting Length to 0 empties the shared builder before it is reused for
                ' reservation start days, which are encoded the same way as the balance days.
                DaysWithMinus.Length = 0
                Try
                    For Each d In USR.Billing.ReservStartsPerYear
                        DaysWithMinus.Append(DaysToUNIXtime2018(d) & ",")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                sbuilder.Append(DaysWithMinus.ToString.TrimEnd(",")) '407
                DaysWithMinus.Clear()
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.prevPersonalFee) '408
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.prevPersonalFeeAlgoritm)
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.prevPersonalFeePlaneDisable))
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PersonalFeeAutomaticChanged))

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.ProstoTV_UserID) '409
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MegogoTV_UserID) '410

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.ProstoTV_UserPassword) '411
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MegogoLogin) '412
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MegogoPassword) '413
                sbuilder.Append(Sep)  'delim
                ' Each Prosto user is written as "ID*Login*Password/\" with the terminator kept
                ' after the last one.
                For Each d In USR.Billing.ProstoUsers
                    DaysWithMinus.Append(d.ID & "*" & d.Login & "*" & d.Password & "/\")
                Next
                sbuilder.Append(DaysWithMinus) '414
                DaysWithMinus.Clear()
                sbuilder.Append(Sep)  'delim
                For Each d In USR.Billing.ProstoPlaylist
                    ' Playlist entries whose URL is three characters or shorter are left out. The
                    ' rest are written as "ID**URL~~". TrimEnd("*") does not remove the closing
                    ' "~~".
                    If d.URL.Length > 3 Then
                        DaysWithMinus.Append(d.ID & "**" & d.URL & "~~")
                    End If

                Next
                sbuilder.Append(DaysWithMinus.ToString.TrimEnd("*")) '415
                DaysWithMinus.Clear()
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.TelegramUserID) '416
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.TelegramGoodUser)) '417
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PersonalFeeDayOfMonth)  '418
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.StartedDate2)) '419
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.StopedDate2)) '420
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.DenyWEBaccess)) '421
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.PersonalFeeDayOfMonthChangeDate)) '422
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.StopedByDates)) '423
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.FriendlyAccessLastStarted)) '424
                sbuilder.Append(Sep)  'delim
                For Each d In USR.Billing.FriendlyAccessStartLog
                    ' Only start times at most MAX_STAT_DAYS days before now are kept, so the
                    ' stored log shrinks as older entries age out on each save.
                    If (Now - d).TotalDays <= MAX_STAT_DAYS Then
                        DaysWithMinus.Append(DateToBinary(d) & ";")
                    End If
                Next
                sbuilder.Append(DaysWithMinus.ToString.TrimEnd(";")) '425
                DaysWithMinus.Clear()
                sbuilder.Append(Sep)  'delim
                ' Computed from the user at save time, not read from a stored field.
                sbuilder.Append(Int(IsFriendlyAccess(USR))) '426
                sbuilder.Append(Sep)  'delim
                ' Connection and disconnection times use UNIX time rather than DateToBinary.
                sbuilder.Append(DateToUNIXtime(USR.Billing.LastConnected)) '427
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToUNIXtime(USR.Billing.LastDisconnected)) '428
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.ReLoginPAPhotspot)) '429

                DaysWithMinus.Length = 0
                ' Each IP and pool binding is written as "IP_INT~PoolGUID~ParentIPobj^" with a
                ' trailing "^". An empty collection gives an empty field.
                For Ind = 0 To USR.Billing.IPandPool.Count - 1
                    Dim Pool = USR.Billing.IPandPool(Ind)
                    DaysWithMinus.Append(Pool.IP_INT & "~" & Pool.PoolGUID & "~" & Pool.ParentIPobj & "^")
                Next

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DaysWithMinus) '430
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.IPTVPORTAL_UserID) '431
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.Sweet_UserID) '432
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.IPTVPORTAL_UserLogin) '433
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.IPTVPORTAL_UserPassword) '434
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.RecomendedPay) '435
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PersonalFeeDisableAtTariffChanged)) '436
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PersonalCreditDisableAtTariffChanged)) '437
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PaysCountInCurTariff) '438
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.OfertaAccepted)) '439
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.DelayedFeeBlockReason) '440
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MoneyAccount) '441
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Ind) '442
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.MoneyBeforeSetAccount) '443
                DaysWithMinus.Length = 0

                Try
                    ' Net-activity days are written regardless of IsAPI or ForseSystemPayments,
                    ' unlike the balance-day lists. They use the same DaysToUNIXtime2018 and comma
                    ' encoding.
                    For Each S_A In USR.Billing.DaysInLastMonthWithNetActivity
                        DaysWithMinus.Append(DaysToUNIXtime2018(S_A) & ",")
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(DaysWithMinus.ToString.TrimEnd(",")) '444
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.SendToTelegram)) '445
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.ZajzevUploaded)) '446
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.Wink_UserName) '447
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.Wink_OTTcode) '448
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.PaysCountInCurTariff2) '449
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.NoBalanceThisUser)) '450
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PayWithAdminsChangeTarif2)) '451
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.NeedToUpdateRecomendations)) '452
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.PrevProcessedDate)) '453
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.LastFeeSize) '454
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.LastFeeSize2) '455
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.UserWithoutAutoWebEnter)) '456
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.OnlySMS)) '457
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.NextTariffAtPayTime)) '458
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.AfterBlockMonthPaymentNeeded)) '459
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastCheckReturnFromBlockTariff)) '460
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.LastPersonalFeeChanged)) '461
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(DateToBinary(USR.Billing.PersonalCreditChangedDate)) '462  
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.FriendlyAccessPrevPeriod) '463  
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.LastFriendlyAccess) '464
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.PrevDalayedFeeOnBlockedState)) '465
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.Locked)) '466
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.Billing.NoTickets)) '467
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.Billing.UserWEBlanguage) '468



                ' Releases the temporary builders and strings before the Billing attribute is
                ' written.
                USRTrfStr = Nothing
                Str7 = Nothing
                Str13 = Nothing
                Str14 = Nothing
                PersonalFeeStr = Nothing
                StrD1 = Nothing
                StrD2 = Nothing
                StrD3 = Nothing
                StrD4 = Nothing
            Catch ex As Exception
                ' As with Autorize, a failure leaves a partial Billing string, which is still
                ' written below.
                ErrorToLog(ex)
            End Try

            ' Written as its own attribute, so the "|" escaping used inside the "||" records is
            ' not needed here.
            MyXML.WriteAttributeString("CryptoPass", Crp.Encrypt(USR.Autorize.Pass)) '355

            MyXML.WriteAttributeString("Billing", sbuilder.ToString)

            ' The traffic-limit attributes are written inside their Try blocks. A failure here
            ' writes no MonthTrafLimits attribute at all, unlike Autorize and Billing.
            Try
                sbuilder = Nothing
                sbuilder = New System.Text.StringBuilder

                sbuilder.Append(USR.MonthTrafLimits.MaxMonthTraffic)   '1

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.MonthTrafLimits.MinStepedPriority)    '2
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.MonthTrafLimits.MinStepedRx)    '3

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.MonthTrafLimits.MinStepedTx)    '4

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.MonthTrafLimits.StepPriority)    '5

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.MonthTrafLimits.StepRx)    '6

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.MonthTrafLimits.StepTx)    '7

                ' The doubled separators here and after CurMonthStart keep empty slots in the
                ' layout.
                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Sep)

                sbuilder.Append(DateToBinary(USR.MonthTrafLimits.CurMonthStart))    '8

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim

                sbuilder.Append(Int(USR.MonthTrafLimits.ResetTrafficOn1stDayInMonth))   '9

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.MonthTrafLimits.BlockOnZero))   '10

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.MonthTrafLimits.TrafLimActive)) '11

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.MonthTrafLimits.BonusMonthTrafRx) '12

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.MonthTrafLimits.BonusMonthTrafTx) '13

                MyXML.WriteAttributeString("MonthTrafLimits", sbuilder.ToString)

            Catch ex As Exception
                ErrorToLog(ex)
            End Try


            ' The daily limits follow the monthly layout, with CurDayMoney and CurDayFeeMoney in
            ' the slots the monthly record uses for its two flags.
            Try
                sbuilder = Nothing
                sbuilder = New System.Text.StringBuilder

                sbuilder.Append(USR.DayTrafLimits.MaxDayTraffic)   '1

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.DayTrafLimits.MinStepedPriority)    '2
                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.DayTrafLimits.MinStepedRx)    '3

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.DayTrafLimits.MinStepedTx)    '4

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.DayTrafLimits.StepPriority)    '5

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.DayTrafLimits.StepRx)    '6

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(USR.DayTrafLimits.StepTx)    '7

                sbuilder.Append(Sep)   'delim
                sbuilder.Append(Sep)

                sbuilder.Append(DateToBinary(USR.DayTrafLimits.CurDayStart))    '8

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Sep)  'delim

                sbuilder.Append(USR.DayTrafLimits.CurDayMoney)   '9

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.DayTrafLimits.CurDayFeeMoney)   '10

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.DayTrafLimits.BlockOnZero))   '11

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(Int(USR.DayTrafLimits.TrafLimActive)) '12

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.DayTrafLimits.BonusDayTrafRx) '13

                sbuilder.Append(Sep)  'delim
                sbuilder.Append(USR.DayTrafLimits.BonusDayTrafTx) '14

                MyXML.WriteAttributeString("DayTrafLimits", sbuilder.ToString)

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' The builder is cleared here, so when NeedPINFO is false nothing can carry over into
            ' the next section.
            sbuilder = Nothing

            ' Personal data is written only on request. Most text values go through Crp.Encrypt,
            ' while Comments, the contract number, scan IDs, address components, VAT and ZIP are
            ' written as they are.
            If NeedPINFO Then

                Try
                    sbuilder = New System.Text.StringBuilder

                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Address))   '1

                    sbuilder.Append(Sep)  'delim
                    sbuilder.Append(USR.PersonalInfo.Comments)    '2

                    ' The telephone slot is only a separator, so that field is always empty.
                    sbuilder.Append(Sep)  'delim  '3 tel

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.ICQ))    '4

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Mail))    '5

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.ContractWithoutPreffix)  '6

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Passport))   '7

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.MobileTel))   '8

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.HomeTel))   '9

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.BornIn))   '10

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(DateToBinary(USR.PersonalInfo.BornDate)))     '11

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Principal))   '12

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Bank))   '13

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.RS))   '14

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.KS))   '15

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.INN))   '16

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.KPP))   '17

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.BIK))   '18

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.OGRN))   '19

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Comments2))     '20

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Comments3))     '21

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Address2))     '22

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Skype))     '23

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Comments4))     '24

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Inform))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Inform2))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Company))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.PassportScanID)

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.Address2ScanID)

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.Name))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.SecondName))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.ThirdName))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(GetFilesStr(USR.PersonalInfo.UserFiles))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.PassportVidan))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(DateToBinary(USR.PersonalInfo.PassportDate)))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.PassportCode))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.PassportSeria))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.PassportNumber))


                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.LS))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.LegalAddress))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.MailingAddress))


                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.BillingAddress))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.AddressComponents(0))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.AddressComponents(1))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.AddressComponents(2))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.AddressComponents(3))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.AddressComponents(4))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.AddressComponents(5))

                    sbuilder.Append(Sep)   'delim
                    sbuilder.Append(USR.PersonalInfo.AddressComponents(6))

                    Dim SumlFields As New System.Text.StringBuilder
                    ' Custom fields are walked from last to first, so records come out in reverse
                    ' list order. Each is "FieldGUID~~value/\", and any "/\" inside a value is
                    ' replaced by "#SPR#" so it cannot end the record early.
                    For i = USR.PersonalInfo.Fields.Count - 1 To 0 Step -1

                        Try

                            Dim FL As User.PersonalInfo2.FieldsAndValues = USR.PersonalInfo.Fields(i)
                            Dim FieldValue As String = ""

                            If FL.FieldType = FieldTypeInfo.TextValue Or FL.FieldType = FieldTypeInfo.ListValue _
                                Or FL.FieldType = FieldTypeInfo.GPS_Coords Or FL.FieldType = FieldTypeInfo.IP_Address Or FL.FieldType = FieldTypeInfo.MAC_Address Then

                                FieldValue = Crp.Encrypt(FL.FieldValue)

                            ElseIf FL.FieldType = FieldTypeInfo.NumValue Then

                                FieldValue = Crp.Encrypt(FL.FieldValue)

                            ElseIf FL.FieldType = FieldTypeInfo.DateValue Then

                                ' A date field without a valid date jumps to Skip_, so no record
                                ' at all is written for it, not even an empty one.
                                If IsDate(FL.FieldValue) Then

                                    FieldValue = Crp.Encrypt(DateToBinary(FL.FieldValue))

                                Else

                                    GoTo Skip_

                                End If

                            ElseIf FL.FieldType = FieldTypeInfo.Master Then

                                ' A Master field whose value is not an array leaves FieldValue
                                ' empty and still writes a record with an empty value.
                                If IsArray(FL.FieldValue) Then

                                    Dim StrsVals As New System.Text.StringBuilder

                                    For i2 = 0 To FL.FieldValue.Length - 1

                                        ' Array items are joined with "||" and the whole joined
                                        ' string is then encrypted.
                                        If i2 > 0 Then StrsVals.Append("||")

                                        StrsVals.Append(FL.FieldValue(i2))

                                    Next

                                    FieldValue = Crp.Encrypt(StrsVals.ToString)

                                    StrsVals.Clear() : StrsVals = Nothing

                                End If

                            ElseIf FL.FieldType = FieldTypeInfo.FlagValue Then

                                ' Flags are stored as Int of the value before encryption.
                                FieldValue = Crp.Encrypt(Int(FL.FieldValue))

                            ElseIf FL.FieldType = FieldTypeInfo.Speed Then

                                ' Speed fields are written without encryption: two encoded dates,
                                ' then traffic and current speeds, joined with "||".
                                Dim Speed = CType(FL.SpeedField, Settings.SpeedFieldInfo)

                                FieldValue = DateToBinary(Speed.RxDate) & "||" & DateToBinary(Speed.TxDate) & "||" &
                                    Speed.RxTraf & "||" & Speed.TxTraf & "||" & Speed.CurRx & "||" & Speed.CurTx

                            ElseIf FL.FieldType = FieldTypeInfo.Traffic Then

                                ' Traffic fields are six counters joined with "||", also without
                                ' encryption.
                                Dim Traf = CType(FL.TrafField, Settings.TrafficFieldInfo)

                                FieldValue = Traf.CurDayTraffic & "||" & Traf.CurDayTrafficOut & "||" & Traf.CurMonthTraffic & "||" & Traf.CurMonthTrafficOut & "||" & Traf.Traffic & "||" & Traf.TrafficOut

                            ElseIf FL.FieldType = FieldTypeInfo.File Or FL.FieldType = FieldTypeInfo.Stock Then

                                ' File and Stock arrays are joined and encrypted the same way as
                                ' Master fields.
                                If IsArray(FL.FieldValue) Then

                                    Dim StrsVals As New System.Text.StringBuilder

                                    For i2 = 0 To FL.FieldValue.Length - 1

                                        If i2 > 0 Then StrsVals.Append("||")

                                        StrsVals.Append(FL.FieldValue(i2))

                                    Next

                                    FieldValue = Crp.Encrypt(StrsVals.ToString)

                                    StrsVals.Clear() : StrsVals = Nothing

                                End If

                            End If

                            SumlFields.Append(FL.FieldGUID & "~~" & FieldValue.Replace("/\", "#SPR#") & "/\")

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try

' Jump target for date fields without a valid date. It sits after the append so the loop moves on
' to the next field.
Skip_:

                    Next

                    sbuilder.Append(Sep) 'delim

                    sbuilder.Append(SumlFields)
                    SumlFields.Clear()
                    sbuilder.Append(Sep) 'delim

                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.ShortAddress))
                    sbuilder.Append(Sep) 'delim

                    sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.ContactPerson))

                    ' Seven address-component strings, indexes 0 to 6, each encrypted and each
                    ' preceded by its own separator.
                    For i = 0 To 6 '7

                        sbuilder.Append(Sep) 'delim
                        sbuilder.Append(Crp.Encrypt(USR.PersonalInfo.AddressComponentsStr(i)))

                    Next

                    sbuilder.Append(Sep) 'delim
                    sbuilder.Append(USR.PersonalInfo.VAT)

                    sbuilder.Append(Sep) 'delim
                    sbuilder.Append(Int(USR.PersonalInfo.UseBaseVAT))

                    sbuilder.Append(Sep) 'delim
                    sbuilder.Append(USR.PersonalInfo.ZIP_CODE)

                    ' Like the traffic limits, this attribute is written only if the whole
                    ' PersonalInfo block succeeds.
                    MyXML.WriteAttributeString("PersonalInfo", sbuilder.ToString)

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try


            End If

            Try
                sbuilder = Nothing
                sbuilder = New System.Text.StringBuilder

                ' Each time-billing entry is followed by "/\", and the last two characters are
                ' then cut off. Entries "a" and "b" give "a/\b/\", which is written as "a/\b".
                If Not IsNothing(USR.Billing.TimeBilling.TimeBillingData) Then
                    For Each d2 In USR.Billing.TimeBilling.TimeBillingData

                        sbuilder.Append(d2 & "/\")

                    Next

                    ' The attribute is written only if the built string is longer than three
                    ' characters. A single one-character entry gives "a/\", three characters, so
                    ' nothing is written.
                    If sbuilder.ToString.Length > 3 Then

                        MyXML.WriteAttributeString("TimeBillingData", Mid(sbuilder.ToString, 1, sbuilder.Length - 2))

                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ServicesStr = Nothing

            ' Closes UserItem, then writes NewLineConst raw so each user's element ends with that
            ' line break.
            MyXML.WriteEndElement()
            MyXML.WriteRaw(NewLineConst)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

End Class

End Namespace
