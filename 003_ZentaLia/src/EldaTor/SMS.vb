' Sends a subscriber message through one of several channels and records the outcome. SendSMS
' fills the text's #TAG# placeholders from the subscriber's billing data. It may then queue the
' text for the agent or email it, and tries a Telegram bot before falling back to the chosen SMS
' provider card. The card is picked by InitCard, and TestCard, when set by the caller, overrides
' it. The provider-specific SendAs_ methods read the instance fields ToAbonent, TestCard and Usr
' and report back through ByRef result flags. Each attempt is logged by WriteToSMSLog, and
' ProcessPayment charges the card's per-message price.
Imports System.IO.Ports
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class SMS

    ''' <summary>
    ''' Message template on entry. SendSMS appends the signature and replaces tags in place, so
    ''' after the call this holds the final text that was sent and logged.
    ''' </summary>
    Public SMSText As String = ""
    ''' <summary>
    ''' Comma-separated list of recipients. SendSMS overwrites it with each prepared number in turn,
    ''' and the SendAs_ methods and WriteToSMSLog read it from here, so after the call it holds the
    ''' last number processed.
    ''' </summary>
    Public ToAbonent As String = ""
    ''' <summary>
    ''' When true, SendSMS stops before any SMS provider is used unless the subscriber qualified for
    ''' the Telegram step, and logs the skip as a failure.
    ''' </summary>
    Public Property SMSOnlyToMessangers As Boolean = False
    ''' <summary>
    ''' Provider card chosen by InitCard. It is dropped if it is no longer in MyParams.SMSCards, and
    ''' it is cleared at the end of SendSMS.
    ''' </summary>
    Friend APIKey As SMSCardsInfo = Nothing
    ''' <summary>
    ''' Optional subscriber whose data fills the tags. With Nothing, no tag values are substituted,
    ''' the agent and Telegram steps are skipped and ProcessPayment records nothing.
    ''' </summary>
    Friend Usr As User = Nothing
    Public NoShowWindow As Boolean = False
    Public ShowDoneMessage As Boolean = False
    ''' <summary>
    ''' Copy of SUCCESS taken after each recipient, so with several numbers it reflects only the
    ''' last one.
    ''' </summary>
    Public Success_ As Boolean = False
    Public Test_POST_Query As String = ""
    ''' <summary>
    ''' If set by the caller, its credentials and type are used instead of APIKey. Otherwise SendSMS
    ''' assigns APIKey to it before dispatch, because every SendAs_ method and ProcessPayment read
    ''' the card from this field.
    ''' </summary>
    Public Property TestCard As SMSCardsInfo = Nothing
    ''' <summary>
    ''' When true, SendSMS also emails the finished text to the subscriber, provided the stored
    ''' address is longer than two characters.
    ''' </summary>
    Friend ReplyToEmail As Boolean = False
    ''' <summary>
    ''' When true, a copy of the text is queued for the subscriber's agent and sending then
    ''' continues as normal.
    ''' </summary>
    Friend ReplyToAgent As Boolean = False
    ''' <summary>
    ''' Result of the latest send attempt. Every SendAs_ call receives it ByRef and writes into it.
    ''' </summary>
    Friend SUCCESS As Boolean = False
    ''' <summary>
    ''' Set when a provider call raised an exception, so an exception can be told apart from a
    ''' provider that answered with a refusal.
    ''' </summary>
    Friend IsError As Boolean = False
    ''' <summary>
    ''' Raw provider reply for the last recipient that was actually dispatched.
    ''' </summary>
    Friend OutMSG As String = ""
    Friend NoSendEmail As Boolean = False
    Friend CardType As Integer = -1
    Friend TestLogin As String = ""
    Friend TestPass As String = ""
    Friend TestPass2 As String = ""
    Friend TestCardName As String = ""
    Friend TestPort As String = ""
    Friend TestTiks As Long
    Friend TestModemChannel As String = ""
    Friend TestPinCode As String = ""

    ''' <summary>
    ''' Chooses a card right away so APIKey is usable even before Usr is assigned; SendSMS runs
    ''' InitCard again once Usr may be known.
    ''' </summary>
    Sub New()
        InitCard()
    End Sub

    ''' <summary>
    ''' Picks APIKey in this order: a preset card, kept only while no user is set; the user's group
    ''' card; the default non-Telegram card with the highest index; otherwise the non-Telegram card
    ''' with the lowest index. Any exception is logged and APIKey is left as it stands.
    ''' </summary>
    Sub InitCard()
        Try
            If Not IsNothing(APIKey) Then
                ' A card removed from the configuration list is discarded, so a stale reference is
                ' never used.
                If MyParams.SMSCards.IndexOf(APIKey) < 0 Then APIKey = Nothing
            End If
            ' With a user present the method falls through even when a card is preset, so the
            ' group card or the defaults below can replace it.
            If Not IsNothing(APIKey) AndAlso IsNothing(Usr) Then Return
            If Not IsNothing(Usr) Then
                If Usr.Billing.Group.ParentSMSCard <> 0 Then
                    ' The group card is not checked for Telegram type here. SendSMS later swaps a
                    ' Telegram card for an SMS card before dispatch.
                    Dim Stat = FindIndexCore.FindSMSCardIndex2(Usr.Billing.Group.ParentSMSCard)

                    If Not IsNothing(Stat) Then
                        APIKey = Stat
                        Return
                    End If
                End If
            End If
            ' The scan runs from the end and returns on the first hit, so with defaults at indexes
            ' 1 and 3 the card at index 3 is chosen.
            For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                Dim d = MyParams.SMSCards(i)

                If Not IsNothing(d) Then
                    If d.IsDefault And Not d.CardType = SMScard.TelegramBot Then
                        APIKey = d
                        Return
                    End If
                End If
            Next

            ' There is no Return in this loop, so each match overwrites the one before. With
            ' non-Telegram cards at indexes 0 and 2 the scan ends on index 0. If no such card
            ' exists, APIKey keeps its earlier value.
            For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                Dim d = MyParams.SMSCards(i)

                If Not IsNothing(d) Then
                    If Not d.CardType = SMScard.TelegramBot Then APIKey = d
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub SendSMS()

        ' A global switch; the method then does nothing at all, with no log and no change to
        ' SUCCESS.
        If NO_SMS Then Return
        If IsNothing(ToAbonent) Then Return
        ' Without a user the signature is looked up in the RUS language slot.
        Dim lang = User.BillingInfo.UserWEBlanguageInfo.RUS

        If Not IsNothing(Usr) Then lang = Usr.Billing.UserWEBlanguage

        ' An empty signature for the language means none is appended. Signature2 is chosen under
        ' the same conditions that send the message to Telegram below, except that OnlySMS is not
        ' checked here.
        If MyParams.SMSInformer.Signature(lang).Length > 0 Then
            If Not IsNothing(Usr) AndAlso (MyParams.UseTelegramMessages And Usr.Billing.TelegramUserID > -1 And Usr.Billing.TelegramGoodUser And Usr.Billing.SendToTelegram) Then
                SMSText &= MyParams.SMSInformer.Signature2(lang)
            Else
                SMSText &= MyParams.SMSInformer.Signature(lang)
            End If
        End If
        ' Run again here because Usr may have been assigned after construction, which lets the
        ' user's group card take effect.
        InitCard()

        If Not IsNothing(Usr) Then
            Dim oldDateUsr As String = ProcessStopDate(Usr, Now)
            Dim PrevMoney As Single = 0

            Try
                ' For a promised payment, the value shown as #CASH-# is the previous pay size,
                ' plus the delayed fee when FastReturn_NoFee is set. Any failure is logged and the
                ' value stays 0.
                If IsPromisedPay(Usr) Then
                    Dim Del = FindIndexCore.FindDelayedPayFromGUID(Usr.Billing.DelayedFeeGUID)

                    If Not IsNothing(Del) Then
                        PrevMoney = Usr.Billing.DelayedPayPrevSize
                        If Del.FastReturn_NoFee Then PrevMoney += Del.DelayedFeeCost
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' AllPayDay feeds #PAYSIZE#. The monthly value for #PAYSIZE2# is derived from it
            ' according to the tariff's payment type.
            Dim AllPayDay As Single = GetDayCost(Usr)
            Dim AllPayMonth As Single = 0

            If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Then
                ' Daily tariffs multiply the day cost by the length of the current month and round
                ' to cents away from zero. For example, 10.5 per day in a 30-day month gives
                ' 315.00.
                AllPayMonth = CSng(Math.Round(AllPayDay * Date.DaysInMonth(Today.Year, Today.Month), 2, MidpointRounding.AwayFromZero))
            ElseIf Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then

                ' For the divided-by-days type with the tariff's own algorithm, the monthly value
                ' is the tariff's DayCost plus PortPay, not a product of days.
                If Usr.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff Then
                    AllPayMonth = CSng(Math.Round(Usr.Billing.Tarif.DayCost + Usr.Billing.Tarif.PortPay, 2, MidpointRounding.AwayFromZero))
                Else
                    AllPayMonth = CSng(Math.Round(AllPayDay * Date.DaysInMonth(Today.Year, Today.Month), 2, MidpointRounding.AwayFromZero))
                End If
            Else
                ' Any other payment type uses the day cost unchanged as the monthly figure.
                AllPayMonth = AllPayDay
            End If

            ' For the divided-by-days type, this replaces whatever the branch above produced with
            ' the recommended pay up to the next fee date, counted from one month minus one day
            ' ahead. The call is outside any Try, so an exception here ends SendSMS.
            If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then AllPayMonth = GetRecomededPayFromDate(Usr, BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now.AddMonths(1).AddDays(-1)), True, True)
            ' Used for #PAYSIZECLEAR#, which is inserted through CStr without the currency
            ' formatting the other money tags get.
            Dim RecomendedPay As Single = CSng(Math.Round(Usr.Billing.RecomendedPay, 2, MidpointRounding.AwayFromZero))

            Try
                Dim n = Now

                ProcessStopDate(Usr, Now)
                ' Tag matching below is case-sensitive. PrepareTags first upper-cases the tags it
                ' knows, so a template written as #usrlogin# still matches. Tags missing from its
                ' list, such as #NAME#, must already be upper case.
                SMSText = PrepareTags(SMSText)
                ' The whole substitution is one expression. Any exception, for example an empty
                ' IP_MAC list, leaves SMSText with only the case normalisation applied; the error
                ' is logged and sending continues. Tags that share a prefix, such as #ADDRESS# and
                ' #ADDRESS2#, cannot collide because the closing # is part of each search string.
                ' The final Replace calls strip the midnight time part from substituted dates.
                SMSText = SMSText.Replace("#USRLOGIN#", Usr.Autorize.Login).Replace("#USRPASS#", Usr.Autorize.Pass).Replace("#STOPDATE#", If(Usr.ActiveState.DaysToStop2 <> Nothing, Usr.ActiveState.DaysToStop2.ToString, Usr.Billing.StopedDate.ToString)).Replace("#NAME#", Usr.PersonalInfo.FIO2).Replace("#STARTDATE#", Usr.Autorize.Date1).Replace("#CASH#", GetFormatedMoney(Usr.Billing.Money)).Replace("#CASH+#", GetFormatedMoney(Usr.Billing.Money - Usr.Billing.PrevMoney)).Replace("#DAYS#", Usr.ActiveState.DaysToStop3).Replace("#EMAIL#", Usr.PersonalInfo.Mail).Replace("#TEL#", Usr.PersonalInfo.MobileTel).Replace("#TARIF#", Usr.Billing.Tarif.Name).Replace("#ADDRESS#", Usr.PersonalInfo.Address).Replace("#ADDRESS2#", Usr.PersonalInfo.Address2).Replace("#ZIP_CODE#", Usr.PersonalInfo.ZIP_CODE).Replace("#DIALIN#", If(Usr.Autorize.DialIn = False, "IP", Usr.Autorize.DialInName)).Replace("#PAYSIZECLEAR#", CStr(RecomendedPay)).Replace("#PASSPORT#", Usr.PersonalInfo.Passport).Replace("#BORN_DATE#", Usr.PersonalInfo.BornDate.Date.ToString.Replace(" 00:00:00", "").Replace(" 0:00:00", "")).Replace("#BORN_IN#", Usr.PersonalInfo.BornIn).Replace("#SERVICES#", Usr.Billing.GetEnabledServices()).Replace("#COMPANY_NAME#", Usr.PersonalInfo.Company).Replace("#DIRECTOR#", Usr.PersonalInfo.Principal).Replace("#BANK#", Usr.PersonalInfo.Bank).Replace("#BANK_ACCOUNT#", Usr.PersonalInfo.RS).Replace("#BANK_ROOT_ACCOUNT#", Usr.PersonalInfo.KS).Replace("#INN#", Usr.PersonalInfo.INN).Replace("#KPP#", Usr.PersonalInfo.KPP).Replace("#BIK#", Usr.PersonalInfo.BIK).Replace("#OGRN#", Usr.PersonalInfo.OGRN).Replace("#MAILING_ADDRESS#", Usr.PersonalInfo.MailingAddress).Replace("#BILLING_ADDRESS#", Usr.PersonalInfo.BillingAddress).Replace("#LEGAL_ADDRESS#", Usr.PersonalInfo.LegalAddress).Replace("#CONTACT_PERSON#", Usr.PersonalInfo.ContactPerson).Replace("#DAY#", CStr(n.Day)).Replace("#MONTH#", CStr(n.Month)).Replace("#YEAR#", CStr(n.Year)).Replace("#HOUR#", CStr(n.Hour)).Replace("#MINUTE#", CStr(n.Minute)).Replace("#SECOND#", CStr(n.Second)).Replace("#LOGIN#", Usr.Autorize.Login).Replace("#CASHNAME#", MyParams.CurrencyName).Replace("#CONTRACT#", Usr.Billing.MyContractPreffix & Usr.PersonalInfo.Contract).Replace("#NEXTCASH#", GetFormatedMoney(GetNextCash3(Usr)).ToString).Replace("#BLOCKCASH#", GetFormatedMoney(GetBlockCash(Usr))).Replace("#PAYSIZE#", GetFormatedMoney(AllPayDay)).Replace("#PAYSIZE2#", GetFormatedMoney(AllPayMonth)).Replace("#IP#", Usr.Autorize.IP_MAC(0).IP).Replace("#MAC#", Usr.Autorize.IP_MAC(0).MAC).Replace("#NEXTFEE#", CStr(BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now))).Replace("#CASH-#", GetFormatedMoney(PrevMoney)).Replace("#RECOMMENDED_PAY#", GetFormatedMoney(GetNextCash(Usr))).Replace("#CLIENT#", Usr.Autorize.Client).Replace("#INFORM1#", Usr.PersonalInfo.Inform).Replace("#INFORM2#", Usr.PersonalInfo.Inform2).Replace("#COMMENT1#", Usr.PersonalInfo.Comments).Replace("#COMMENT2#", Usr.PersonalInfo.Comments2).Replace("#COMMENT3#", Usr.PersonalInfo.Comments3).Replace("#COMMENT4#", Usr.PersonalInfo.Comments4).Replace("#SMOTRESHKA_LOGIN#", Usr.Billing.SmotreshkaLogin).Replace("#SMOTRESHKA_PASS#", Usr.Billing.SmotreshkaPass).Replace("#MEGOGO_LOGIN#", Usr.Billing.MegogoLogin).Replace("#MEGOGO_PASS#", Usr.Billing.MegogoPassword).Replace("#IPTVPORTAL_LOGIN#", Usr.Billing.IPTVPORTAL_UserLogin).Replace("#IPTVPORTAL_PASS#", Usr.Billing.IPTVPORTAL_UserPassword).Replace("#CREATION_DATE#", Usr.Billing.CreationDate.Date.ToString).Replace("#PAY_DAY#", CStr(BG_Fee.GetRealNextFeeDate(Usr).Day)).Trim.Replace(" 00:00:00", "").Replace(" 0:00:00", "") 'time
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Try
                ' Extra address entries map to numbered tags starting at 1, so #IP1# and #MAC1#
                ' come from the second entry. PrepareTags normalises numbers up to 7 for IP and
                ' MAC.
                For i1 = 1 To Usr.Autorize.IP_MAC.Count - 1
                    SMSText = SMSText.Replace("#IP" & CStr(i1) & "#", Usr.Autorize.IP_MAC(i1).IP).Replace("#MAC" & CStr(i1) & "#", Usr.Autorize.IP_MAC(i1).MAC).Replace("#USRLOGIN" & CStr(i1) & "#", Usr.Autorize.IP_MAC(i1).AdditionalCrendential.Login).Replace("#LOGIN" & CStr(i1) & "#", Usr.Autorize.IP_MAC(i1).AdditionalCrendential.Login).Replace("#USRPASS" & CStr(i1) & "#", Usr.Autorize.IP_MAC(i1).AdditionalCrendential.Pass)
                Next

                If ReplyToEmail Then
                    If Usr.PersonalInfo.Mail.Length > 2 Then SendEmail(Usr, SMSText, "")
                End If

                ' When the subscriber is connected through the agent and the setting allows it,
                ' the text is only queued for the agent and the method returns with SUCCESS set.
                ' No Telegram, SMS or log entry follows, and Usr, TestCard and APIKey are not
                ' cleared on this path.
                If Usr.ActiveState.ConnectedAgent And Usr.Billing.Connected And MyParams.SMSInformer.NoSMSifAgent Then
                    Dim id As Long = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                    Usr.ActiveState.MSGtoSend.Add(id & "/*\" & Core_Unix.GetRTFstring(SMSText))
                    SUCCESS = True
                    IsError = False
                    Return
                End If

                If ReplyToAgent Then
                    Dim id As Long = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                    Usr.ActiveState.MSGtoSend.Add(id & "/*\" & Core_Unix.GetRTFstring(SMSText))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If

        Dim SMSesSent As Boolean = False

        ' The Telegram step needs the global option, a known chat id, a user marked as reachable,
        ' the user's own opt-in, and OnlySMS not set.
        If MyParams.UseTelegramMessages Then

            If Not IsNothing(Usr) Then

                If Usr.Billing.TelegramUserID > -1 And Usr.Billing.TelegramGoodUser And Usr.Billing.SendToTelegram And Not Usr.Billing.OnlySMS Then
                    Dim GoodCard = GetTelegramCardFromUser(Usr)

                    If Not IsNothing(GoodCard) Then

                        ' The card's ID supplies the bot token part of the Bot API path, and the
                        ' chat id and text are URL-escaped into the query string.
                        Dim URL = GoodCard.ID & "/sendMessage?chat_id=" & Uri.EscapeDataString(Usr.Billing.TelegramUserID) & "&text=" & Uri.EscapeDataString(SMSText)

                        Dim fullUrl = "https://api.telegram.org/bot" & URL
                        Dim result = ""
                        SUCCESS = False

                        Try

                            ' TelegramHTTPSerror is shared process-wide. Once an exception
                            ' mentioning SSL is seen, every later Telegram send goes straight
                            ' through AlternateSendToTelegram.
                            If Not TelegramHTTPSerror Then
                                result = POSTWebRequest(fullUrl, "", Nothing, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.URLENCODE, True, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                            Else
                                result = AlternateSendToTelegram(New MyWebClient, URL)
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex)

                            If ex.Message.Contains(" SSL ") Then
                                TelegramHTTPSerror = True
                                result = AlternateSendToTelegram(New MyWebClient, URL)
                            End If
                        End Try
                        ' Success is judged by the "ok":true fragment of the JSON reply. A "chat
                        ' not found" reply marks the user as unreachable, so future calls skip
                        ' Telegram for them.
                        SUCCESS = result.Contains("""ok"":true")
                        If result.Contains("chat not found") Then Usr.Billing.TelegramGoodUser = False

                        If SUCCESS Then
                            WriteToSMSLog("OK", True)
                            ' After a Telegram success the method returns unless AlwaysSMS asks
                            ' for an SMS too. Like the agent path, this return leaves Usr,
                            ' TestCard and APIKey set.
                            If Not MyParams.AlwaysSMS Then Return
                        Else
                            WriteToSMSLog(result, True)
                        End If
                    End If

                    ' This is set whenever the user qualifies for Telegram, even if no bot card
                    ' was found or the send failed, and that is what lets the SMSOnlyToMessangers
                    ' check below pass.
                    SMSesSent = True
                End If
            End If
        End If

        Try

            ' A Telegram card, for example a group card, cannot carry an SMS, so it is swapped for
            ' a non-Telegram card. Neither loop exits early, so the lowest-index default wins, and
            ' failing that the lowest-index non-Telegram card. A Nothing APIKey throws here; the
            ' exception is logged and the check further down handles the missing card.
            If APIKey.CardType = SMScard.TelegramBot Then
                Dim IsFounded As Boolean = False

                For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                    Dim d = MyParams.SMSCards(i)

                    If Not IsNothing(d) Then
                        If Not d.CardType = SMScard.TelegramBot Then

                            If d.IsDefault Then
                                IsFounded = True
                                APIKey = d
                            End If
                        End If
                    End If
                Next

                If Not IsFounded Then

                    For i = MyParams.SMSCards.Count - 1 To 0 Step -1
                        Dim d = MyParams.SMSCards(i)

                        If Not IsNothing(d) Then
                            If Not d.CardType = SMScard.TelegramBot Then
                                APIKey = d
                                IsFounded = True
                            End If
                        End If
                    Next
                End If

                ' No SMS-capable card exists, so the method returns without a log entry.
                If Not IsFounded Then Return
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        If SMSOnlyToMessangers And SMSesSent = False Then
            ' Logs a fixed message from the string table as a failed attempt, so the skip still
            ' appears in the SMS log.
            WriteToSMSLog(Strings(1733), False)
            SUCCESS = False
            Exit Sub
        End If

        If IsNothing(APIKey) And IsNothing(TestCard) Then Return
        ' Every comma-separated number receives the same text, and each success is charged
        ' separately by ProcessPayment.
        Dim DDD = ToAbonent.Split(","c)

        For Each _Tel In DDD
            ' Written back into the field because the SendAs_ methods and WriteToSMSLog read the
            ' current number from ToAbonent.
            ToAbonent = PrepareMobTel(_Tel.Trim)

            Try
                Dim PB As New MyWebClient
                Dim IsSuccess As Boolean = False
                Dim SrvRet = ""
                ' Ampersands are removed because several providers place the text unescaped into a
                ' query string, where an & would start a new parameter.
                SMSText = SMSText.Replace("&", "")
                Dim _type As SMScard = -1
                Dim _id = ""
                Dim _pass = ""
                Dim _sender = "internet"
                ' A caller-supplied TestCard takes priority. After the first recipient TestCard
                ' has been set from APIKey, so later recipients also take this branch with the
                ' same card.
                If Not IsNothing(TestCard) Then
                    _id = TestCard.ID
                    _pass = TestCard.Password
                    _type = TestCard.CardType
                    _sender = TestCard.SenderName
                Else
                    _id = APIKey.ID
                    _pass = APIKey.Password
                    _type = APIKey.CardType
                    _sender = APIKey.SenderName
                End If

                Dim LongSrvRest = ""
                Dim Rets = ""
                SUCCESS = False
                IsError = False
                ' From here on TestCard holds the card for this send, which is why the dispatch
                ' below switches on TestCard.CardType.
                If IsNothing(TestCard) Then TestCard = APIKey
                IsError = False

                ' Numbers of four characters or fewer are not sent but count as success, and the
                ' empty reply is still logged below.
                If ToAbonent.Length > 4 Then
                    ' Only the part before the first comma or semicolon is kept.
                    ToAbonent = ToAbonent.Split(",")(0).Split(";")(0)

                    If ToAbonent.Trim.Length > 4 Then

                        ' Card types without a case here, such as the Telegram bot, leave SUCCESS
                        ' false and the reply empty, so they are counted as a send error below.
                        Select Case TestCard.CardType

                            Case SMScard.smspilot_ru
                                SendAs_SmSPilot(SrvRet, IsError, SUCCESS, PB, _id, SMSText, _sender)
                            Case SMScard.smsclub_mobi
                                ' A Password2 of "1" on the card selects SendAs_SmSClub's first
                                ' protocol variant; any other value selects the other.
                                SendAs_SmSClub(SrvRet, IsError, SUCCESS, PB, _id, _pass, SMSText, _sender, If(TestCard.Password2 = "1", 1, 0))
                            Case SMScard.bulksms_md
                                SendAs_BulkSMS(SrvRet, IsError, SUCCESS, PB, _id, _pass, SMSText, _sender)
                            Case SMScard.usbmodem
                                SendAs_modem(SrvRet, SUCCESS, PB, TestCard.TikID, TestCard.USB_PORT.ToLower, SMSText, TestCard.Channel)
                            Case SMScard.usbmodem2
                                SendAs_modem2(SrvRet, SUCCESS, PB, TestCard.TikID, TestCard.USB_PORT.ToLower, SMSText, TestCard.PinCode)
                            Case SMScard.sms_mir_ru
                                SendAs_SmSMir(SrvRet, IsError, SUCCESS, PB, TestCard.ID, TestCard.Password2, TestCard.Password, SMSText, _sender)
                            Case SMScard.customapi

                                ' The custom card's ID is its URL template. Tag case is normalised
                                ' and written back into TestCard.ID before SendAs_CustomAPI
                                ' substitutes the values.
                                TestCard.ID = PrepareTags(TestCard.ID)

                                SendAs_CustomAPI(SrvRet, SUCCESS, PB, SMSText, Usr, _sender)
                            Case SMScard.sms1000
                                SendAs_SmS1000(SrvRet, IsError, SUCCESS, PB, _id, SMSText, _sender)
                            Case SMScard.Express_Sms_ru
                                SendAs_ExpressSMS(SrvRet, IsError, SUCCESS, PB, _id, SMSText)
                            Case SMScard.Mobipace_com
                                SendAs_Mobipace(SrvRet, IsError, SUCCESS, PB, _id, SMSText)
                            Case SMScard.Eskiz_uz
                                SendAs_Eskiz_uz(SrvRet, IsError, SUCCESS, PB, _id, SMSText)

                        End Select

                        OutMSG = SrvRet
                    End If
                Else
                    SUCCESS = True
                    IsError = False
                End If

                Dim SendLogArgBrk As Boolean = False

                ' A confirmed send resets the global consecutive-error counter.
                If SUCCESS And IsError = False Then
                    WriteToSMSLog(SrvRet)
                    SendLogArgBrk = True
                    If MyParams.SMSsendErrors > 0 Then MyParams.SMSsendErrors = 0
                    IsSuccess = True
                Else

                    ' A failure that came with a reply is logged with the card type name and the
                    ' reply. LastCheckAlive is updated when no exception occurred, because the
                    ' provider did answer. The jump then skips the generic log step.
                    If SrvRet.Length > 1 Then

                        If ToAbonent.Length > 4 Then
                            WriteToSMSLog(String.Format(Strings(925), [Enum].GetName(GetType(SMScard), _type), SrvRet))
                            SendLogArgBrk = True
                            IsSuccess = False

                            If Not IsError Then APIKey.LastCheckAlive = Now
                        End If

                        GoTo SkipError
                    Else
                        ' A failure without a usable reply only increments the global error
                        ' counter. The generic block below then logs the empty reply.
                        MyParams.SMSsendErrors += 1
                    End If
                End If

                If ToAbonent.Length > 4 Then

                    If Not SendLogArgBrk Then
                        WriteToSMSLog(SrvRet)
                    End If
                End If

SkipError:
                ' Reached on every non-exceptional path for each number; exceptions in the loop
                ' body are logged and the next number is tried.
                Success_ = SUCCESS
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Next

        ' Cleared so a reused instance runs the card choice again from scratch and does not send
        ' with the previous card or user.
        Usr = Nothing
        TestCard = Nothing
        APIKey = Nothing
    End Sub

    ''' <summary>
    ''' Normalises the case of known #TAG# markers so that SendSMS and SendAs_CustomAPI can match
    ''' them with case-sensitive Replace calls. The scan treats each closing # as the next opening
    ''' one. For "a #tel# b #msg#", it turns the segment from position 3 to 7 into #TEL#, rejects "#
    ''' b #", then turns the segment from 11 to 15 into #MSG#. Replacements keep the length, so the
    ''' positions stay valid. The loop ends when InStr finds no further #.
    ''' </summary>
    Friend Function PrepareTags(Text As String) As String

        Try
            Dim Tags As New List(Of String) From {
                "#USRLOGIN#", "#USRPASS#", "#STOPDATE#", "#NAME#", "#CASH#", "#CASH+#", "#DAYS#", "#CASHNAME#", "#CONTRACT#",
                "#NEXTCASH#", "#BLOCKCASH#", "#PAYSIZE#", "#PAYSIZE2#", "#NEXTFEE#", "#CASH-#", "#RECOMMENDED_PAY#",
                "#CLIENT#", "#INFORM1#", "#INFORM2#", "#COMMENT1#", "#COMMENT2#", "#COMMENT3#", "#COMMENT4#",
                "#IP#", "#IP1#", "#IP2#", "#IP3#", "#IP4#", "#IP5#", "#IP6#", "#IP7#",
                "#MAC#", "#MAC1#", "#MAC2#", "#MAC3#", "#MAC4#", "#MAC5#", "#MAC6#", "#MAC7#",
                "#USRLOGIN1#", "#USRLOGIN2#", "#USRLOGIN3#", "#USRLOGIN4#", "#USRLOGIN5#", "#USRLOGIN6#", "#USRLOGIN7#",
                "#USRPASS1#", "#USRPASS2#", "#USRPASS3#", "#USRPASS4#", "#USRPASS5#", "#USRPASS6#",
                "#TEL#", "#MSG#", "#SENDER#"
                }
            Dim st = InStr(Text, "#")

            While st > 0
                Dim en = InStr(st + 1, Text, "#")

                If en > 0 Then
                    Dim Ustr = Mid(Text, st, en - st + 1)
                    Dim lu = Ustr.ToUpper

                    If Tags.IndexOf(lu) > -1 Then
                        ' InStr is 1-based, so Substring(0, st - 1) is the text before the opening
                        ' # and Substring(en) is the text after the closing #.
                        Text = Text.Substring(0, st - 1) & lu & Text.Substring(en)
                        Dim sdfas = ""
                    End If
                End If
                st = en
            End While
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return Text
    End Function

    ''' <summary>
    ''' Queues one row for the sms table through AddToSQLStack instead of writing directly. The row
    ''' holds the client name, or empty without a user; the number and timestamp; the text with #,
    ''' quotes and newlines removed; the first 254 characters of the reply; the user's short GUID,
    ''' or 0; and the Telegram flag.
    ''' </summary>
    <STAThread>
    Friend Sub WriteToSMSLog(SrvRet As String, Optional ToTelegram As Boolean = False)

        Try
            AddToSQLStack("INSERT INTO `sms` (`user_name`,`tel`,`smstime`,`smstext`,`srvret`, `user_guid`, `provider_type`) VALUES ('" & If(Not IsNothing(Usr), EscapeString(Usr.Autorize.Client), "") & "','" & EscapeString(ToAbonent) & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','" & EscapeString(SMSText.Replace("#", "").Replace("""", "").Replace(NewLineConst, " ")) & "','" & EscapeString(Mid(SrvRet, 1, 254).Replace("""", "").Replace(NewLineConst, " ")) & "','" & If(Not IsNothing(Usr), Usr.Autorize.ShortGUID, 0) & "'," & Int(ToTelegram) & ");", False, "-1")

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Charges the card's per-message price to the user. Amounts below 0.01 in absolute value are
    ''' ignored, and a negative price gives a credit. With a price of 1.5, Money drops by 1.5 and
    ''' the queued moneys row holds "-1.5", with any decimal comma turned into a dot for SQL.
    ''' TestCard must already be set; otherwise the exception is logged and nothing is charged.
    ''' </summary>
    Private Sub ProcessPayment(Usr As User)

        Try

            If Math.Abs(TestCard.PaySize) >= 0.01 AndAlso Not IsNothing(Usr) Then
                Dim PaySize = ""
                PaySize = Math.Round(CDec(-TestCard.PaySize), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
                Usr.Billing.Money -= TestCard.PaySize
                ' The balance field is the user's in-memory Money after the deduction, rounded to
                ' cents. The row uses action id 50 and a caption from the string table.
                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & PaySize & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Strings(1766)) & "','" & Math.Round(CDec(Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Usr.Autorize.ShortGUID) & "',50, '', 0, '" & PaySize & "','0',0);", True, "-1")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends through a user-defined HTTP endpoint described by TestCard. ID is the URL template,
    ''' POST_Query the optional body template and HTTP_Headers the header templates.
    ''' SuccessСondition decides which replies count as delivered. The SUCCESS parameter shadows the
    ''' field; SendSMS passes the field itself, so the effect is the same.
    ''' </summary>
    Friend Sub SendAs_CustomAPI(ByRef MSG As String, ByRef SUCCESS As Boolean, PB As WebClient, MySMStext As String, Usr As User, SenderName As String)

        Try
            ' A fresh 10-digit random value per call fills #RND#, which templates can use as a
            ' message id.
            Dim Rnd = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
            Dim MyCred As NetworkCredential = Nothing
            If TestCard.UseBasicAuth Then MyCred = New NetworkCredential(TestCard.HTTP_Basic_Login, TestCard.HTTP_Basic_Password)
            Dim USER_GUID = ""
            If Not IsNothing(Usr) Then USER_GUID = Usr.Autorize.ShortGUID2
            Dim Hdr As New List(Of String)
            ' Hdr is a flat array of alternating names and values. Header values receive the raw
            ' message text without URL escaping and, with a user, the telnet-style tags as well.
            For Each itm In TestCard.HTTP_Headers
                Dim val = itm.Value
                val = val.Replace("#MSG#", If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext)).Replace("#TEL#", ToAbonent.Replace("+", "%2B")).Replace("#SENDER#", SenderName).Replace("#RND#", Rnd).Replace("#MSG_UTF8#", Cp1251ToUTF8(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext))).Replace("#DAY#", Now.Day).Replace("#MONTH#", Now.Month).Replace("#YEAR#", Now.Year).Replace("#HOUR#", Now.Hour).Replace("#MINUTE#", Now.Minute).Replace("#SECOND#", Now.Second)
                If Not IsNothing(Usr) Then val = ProcessTelnetTags(Usr, val)
                Hdr.AddRange({itm.Name, val})
            Next


            ' An empty body template means a GET request with everything in the URL. Otherwise the
            ' URL is posted to with the filled body.
            If String.IsNullOrEmpty(TestCard.POST_Query.Trim) Then
                ' The message is escaped before the global "+" to "%2B" pass, so that pass only
                ' touches pluses from the template and the other inserted values.
                Dim FullURL = TestCard.ID.Replace("#MSG#", Uri.EscapeDataString(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext))).Replace("#TEL#", ToAbonent.Replace("+", "%2B")).Replace("#SENDER#", SenderName).Replace("+", "%2B").Replace("#RND#", Rnd).Replace("#USER_ID#", USER_GUID)
                FullURL = FullURL.Replace("#MSG_UTF8#", Uri.EscapeDataString(Cp1251ToUTF8(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext)))) 'encodeUTF
                FullURL = FullURL.Replace("#DAY#", Now.Day)
                FullURL = FullURL.Replace("#MONTH#", Now.Month)
                FullURL = FullURL.Replace("#YEAR#", Now.Year)
                FullURL = FullURL.Replace("#HOUR#", Now.Hour)
                FullURL = FullURL.Replace("#MINUTE#", Now.Minute)
                FullURL = FullURL.Replace("#SECOND#", Now.Second)
                AddToGoodURL(FullURL)
                MSG = POSTWebRequest(FullURL, "", Hdr.ToArray, WEB_Request_Action.rGET, TestCard.Content, False, MyCred, TestCard.UserAgent)
            Else
                Dim FullURL = TestCard.ID
                Dim PostQuery = TestCard.POST_Query.Replace("#MSG#", EscapeString2(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext))).Replace("#TEL#", EscapeString2(ToAbonent.Replace("+", "%2B"))).Replace("#SENDER#", EscapeString2(SenderName)).Replace("+", "%2B").Replace("#RND#", Rnd)
                PostQuery = PostQuery.Replace("#MSG_UTF8#", Cp1251ToUTF8(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext))).Replace("#USER_ID#", USER_GUID)
                FullURL = FullURL.Replace("#DAY#", Now.Day)
                FullURL = FullURL.Replace("#MONTH#", Now.Month)
                FullURL = FullURL.Replace("#YEAR#", Now.Year)
                FullURL = FullURL.Replace("#HOUR#", Now.Hour)
                FullURL = FullURL.Replace("#MINUTE#", Now.Minute)
                FullURL = FullURL.Replace("#SECOND#", Now.Second)
                PostQuery = PostQuery.Replace("#DAY#", Now.Day)
                PostQuery = PostQuery.Replace("#MONTH#", Now.Month)
                PostQuery = PostQuery.Replace("#YEAR#", Now.Year)
                PostQuery = PostQuery.Replace("#HOUR#", Now.Hour)
                PostQuery = PostQuery.Replace("#MINUTE#", Now.Minute)
                PostQuery = PostQuery.Replace("#SECOND#", Now.Second)
                PostQuery = PostQuery.Replace("#USER_ID#", USER_GUID)
                Dim Content = WEB_CONTENT_TYPE.XML
                ' The content type is guessed from the filled body. {"to":"1"} has braces and a
                ' colon, so it goes as JSON. a=1&b=2 goes URL-encoded. A body starting with <?xml,
                ' or anything else, goes as XML.
                If PostQuery.Contains("{"c) And PostQuery.Contains("}"c) And PostQuery.Contains(":"c) Then

                    Content = WEB_CONTENT_TYPE.JSON
                Else

                    If PostQuery.Contains("="c) And (PostQuery.Contains("?"c) Or PostQuery.Contains("&"c)) And Not PostQuery.Contains("<?xml") Then
                        Content = WEB_CONTENT_TYPE.URLENCODE
                    End If
                End If

                AddToGoodURL(FullURL)
                MSG = POSTWebRequest(FullURL, PostQuery, Hdr.ToArray, WEB_Request_Action.rPOST, Content, False, MyCred, TestCard.UserAgent)
            End If

            ' An empty condition treats any reply as success. Otherwise the reply must contain the
            ' condition, compared in upper case with Like. If the condition is an invalid Like
            ' pattern, for example one with an unbalanced [, it falls back to a plain Contains.
            If TestCard.SuccessСondition.Trim.Length = 0 Then
                SUCCESS = True
            Else

                Try
                    SUCCESS = MSG.ToUpper Like "*" & TestCard.SuccessСondition.ToUpper & "*"
                Catch ex1 As Exception

                    Try
                        SUCCESS = MSG.ToUpper.Contains(TestCard.SuccessСondition.ToUpper)
                    Catch ex2 As Exception
                    End Try
                End Try
            End If

            ' Reached whether or not SUCCESS was set, after the request returned without an
            ' exception.
            ProcessPayment(Usr)
        Catch ex As Exception
            MSG = ex.Message

            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends with a GET request whose text is only stripped of # and has pluses encoded, so other
    ''' special characters reach the query as they are. The reply must contain "SUCCESS=" to count
    ''' as delivered.
    ''' </summary>
    Friend Sub SendAs_SmSPilot(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As MyWebClient, CardID As String, MySMStext As String, SenderName As String)

        Try

            Try
                ' Sets the process-wide ServicePointManager protocol flags before each provider
                ' call. An exception is swallowed so the request is still attempted.
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try

            Dim URL = If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext).Replace("#", "").Replace("+", "%2B") & "&to=" & ToAbonent.Replace("+", "%2B") & "&from=" & SenderName & "&apikey=" & CardID
            MSG = PB.DownloadMyString("http://smspilot.ru/api.php?send=" & URL, 10000)

            If MSG.Contains("SUCCESS=") Then
                SUCCESS = True
                ProcessPayment(Usr)
            End If
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A GET with the card ID as key. Only a reply containing an error code element equal to 0
    ''' counts as success, and only then is the message charged.
    ''' </summary>
    Friend Sub SendAs_SmS1000(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As MyWebClient, CardID As String, MySMStext As String, SenderName As String)

        Try

            Try
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try

            Dim URL = "https://ssl.bs00.ru/?method=push_msg&key=" & CardID & "&text=" & If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext).Replace("#", "").Replace("+", "%2B") & "&phone=" & ToAbonent.Replace("+", "%2B") & "&sender_name=" & SenderName
            MSG = PB.DownloadMyString(URL, 10000)

            If MSG.Contains("<err_code>0</err_code>") Then
                SUCCESS = True
                ProcessPayment(Usr)
            End If
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs two steps. The first POST authorises with the card's ID and Password, with quotes
    ''' escaped for JSON, and yields a SessionId; the second sends the message under it. A reply
    ''' without "Status":"Success" at either step replaces MSG with its Status value when that key
    ''' exists.
    ''' </summary>
    Friend Sub SendAs_Mobipace(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As WebClient, CardID As String, MySMStext As String)

        Try

            Try
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try

            Dim json_a = "{""Username"":""" & TestCard.ID.Replace("""", "\""") & """,""Password"": """ & TestCard.Password.Replace("""", "\""") & """}"
            Dim DomainName = TestCard.Password.ToLower.Replace("https://", "").Replace("http://", "").Replace("express-sms.ru", "")
            MSG = POSTWebRequest("https://api.mobipace.com:444/v3/authorize", json_a, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

            If MSG.Contains("""Status"":""Success""") Then
                Dim json = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MSG)

                If json.ContainsKey("SessionId") Then
                    Dim token = ""
                    token = json("SessionId")
                    ' Each send carries a fresh 15-digit random Reference, and newlines in the
                    ' JSON-encoded body are replaced with \r.
                    Dim json_to_send = "{""SessionId"":""" & token & """,""Sender"":""" & TestCard.SenderName & """, ""Messages"":[{""Recipient"":""" & ToAbonent & """, ""Body"":""" & EncodeJSON(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext)).Replace(NewLineConst, "\r") & """,""Reference"":""" & GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9") & """}]}"
                    MSG = POSTWebRequest("https://api.mobipace.com:444/v3/Send", json_to_send, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                    If MSG.Contains("""Status"":""Success""") Then
                        SUCCESS = True

                        ProcessPayment(Usr)
                    Else
                        json = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MSG)

                        If json.ContainsKey("Status") Then MSG = json("Status")
                    End If
                End If
            Else
                Dim json = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MSG)

                If json.ContainsKey("Status") Then MSG = json("Status")
            End If
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a bearer token cached on the card. Password2 holds the token and PinCode holds its
    ''' issue time as a DateToBinary number. A token is reused for up to 60 minutes: issued at
    ''' 10:00, it is reused at 10:45 and replaced at 11:01.
    ''' </summary>
    Friend Sub SendAs_Eskiz_uz(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As WebClient, CardID As String, MySMStext As String)

        Try

            Try
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try

            Dim tokenDateTime As Date = Nothing

            If IsNumeric(TestCard.PinCode) Then
                tokenDateTime = DateFromBinary(CLng(TestCard.PinCode))
                ' An issue time in the future is reset to Nothing, that is Date.MinValue, so the
                ' elapsed time is huge and a new login is forced. A non-numeric PinCode has the
                ' same effect.
                If (Now - tokenDateTime).TotalSeconds < 0 Then tokenDateTime = Nothing
            End If

            If (Now - tokenDateTime).TotalMinutes > 60 Or TestCard.Password2.Length = 0 Then
                MSG = POSTWebRequest("https://notify.eskiz.uz/api/auth/login", "email=" & TestCard.ID & "&password=" & TestCard.Password, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                Dim json = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MSG)

                If json.ContainsKey("data") Then

                    ' If the login reply carries no data.token, the old Password2 is kept and used
                    ' for the send below.
                    If json("data").ContainsKey("token") Then
                        TestCard.Password2 = CStr(json("data")("token"))
                        TestCard.PinCode = CStr(DateToBinary(Now))
                    End If
                End If
            End If

            Dim headers = {"Authorization", "Bearer " & TestCard.Password2}
            MSG = POSTWebRequest("https://notify.eskiz.uz/api/message/sms/send", "mobile_phone=" & ToAbonent.Trim.TrimStart("+"c) & "&message=" & MySMStext.Replace("+", "%2B") & "&from=" & TestCard.SenderName.Replace("+", "%2B"), headers, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, True, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
            Dim json2 = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MSG)

            ' A reply without a status key leaves SUCCESS false and MSG set to the raw reply.
            If json2.ContainsKey("status") Then

                If json2("status") <> "error" Then
                    SUCCESS = True

                    ProcessPayment(Usr)
                Else

                    If json2.ContainsKey("message") Then MSG = json2("message")
                End If
            End If
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex, , True)
        End Try
    End Sub

    Friend Sub SendAs_ExpressSMS(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As WebClient, CardID As String, MySMStext As String)

        Try

            Try
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try

            Dim json_a = "{""messages"": [{" & """recipient"": """ & ToAbonent & """,""recipientType"": ""recipient"",""id"": ""string"",""source"": ""string"",""timeout"": 3600,""shortenUrl"": true,""text"": """ & EncodeJSON(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext)).Replace(NewLineConst, "\r") & """}],""validate"": false}"
            Dim json_h = {"X-Token", TestCard.ID}
            Dim DomainName = TestCard.Password.ToLower.Replace("https://", "").Replace("http://", "").Replace("express-sms.ru", "")
            Dim URL = "https://" & DomainName & ".express-sms.ru/json/v1.0/sms/send/text"
            MSG = POSTWebRequest(URL, json_a, json_h, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

            If MSG.Contains("""success"":true") Then
                SUCCESS = True

                ProcessPayment(Usr)
            Else
                Dim json = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MSG)

                If json.ContainsKey("error") Then
                    ' On failure MSG is replaced by the error description when the reply has one.
                    If json("error").ContainsKey("descr") Then MSG = json("error")("descr")
                End If
            End If
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Supports two protocol variants selected by ProtocolType. Variant 1 sends the URL-escaped
    ''' text, with the password escaped and the plus removed from the number. The other variant
    ''' sends the text as Base64 of its Windows-1251 bytes with # removed.
    ''' </summary>
    Friend Sub SendAs_SmSClub(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As MyWebClient, CardID As String, CardPswd As String, MySMStext As String, SenderName As String, ProtocolType As Integer)

        Try

            Try
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try

            Dim UTF8string = Uri.EscapeDataString(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext))
            Dim URL = ""

            If ProtocolType = 1 Then
                URL = "https://my.smsclub24.ru/sendsms.php?user=" & CardID & "&pwd=" & Uri.EscapeDataString(CardPswd) & "&sadr=" & SenderName & "&dadr=" & ToAbonent.Replace("+", "") & "&text=" & UTF8string.Replace("+", "%2B") & "&type_send_1=sms"
            Else
                UTF8string = Convert.ToBase64String(Encoding.GetEncoding(1251).GetBytes(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext).Replace("#", "")))
                URL = "https://gate.smsclub.mobi/hfw_smpp_addon/httpsendsms.php?username=" & CardID & "&password=" & CardPswd & "&from=" & SenderName & "&to=" & ToAbonent.Replace("+", "%2B") & "&text=" & UTF8string.Replace("+", "%2B")
            End If

            MSG = PB.DownloadMyString(URL, 10000)
            Dim Msgs = MSG

            ' And binds tighter than Or. Variant 1 succeeds when the reply lacks "wrong" in any
            ' case. The other variant succeeds when the reply holds the "=IDS START=" marker or is
            ' longer than 85 characters.
            If Not Msgs.ToLower.Contains("wrong") And ProtocolType = 1 Or (Msgs.Contains("=IDS START=") Or Msgs.Length > 85) And ProtocolType <> 1 Then
                SUCCESS = True

                ProcessPayment(Usr)
            Else
                SUCCESS = False
            End If
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the parameters with GETWebRequest to the provider's SendSMSSimple method. Any reply
    ''' without an exception counts as success and is charged.
    ''' </summary>
    Friend Sub SendAs_BulkSMS(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As MyWebClient, CardID As String, CardPswd As String, MySMStext As String, SenderName As String)

        Try

            Try
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try
            Dim PAR = ""
            Dim PostString = "http://api.bulksms.md:8082/UnifunBulkSMSAPI.asmx/SendSMSSimple?username=" & CardID & "&password=" & CardPswd & "&from=" & SenderName & "&to=" & ToAbonent.Replace("+", "%2B") & "&text=" & If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext).Replace("#", "").Replace("+", "%2B") & "&dlrmask=1&charset=windows-1251&coding=2&dlrurl="

            MSG = GETWebRequest("http://api.bulksms.md:8082/UnifunBulkSMSAPI.asmx/SendSMSSimple", "username=" & CardID & "&password=" & CardPswd & "&from=" & SenderName & "&to=" & ToAbonent.Replace("+", "%2B") & "&text=" & If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext).Replace("#", "").Replace("+", "%2B") & "&dlrmask=1&charset=windows-1251&coding=2&dlrurl=")
            SUCCESS = True

            ProcessPayment(Usr)
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The request is signed with a lower-case MD5 over the uid, the method name and the parameters
    ''' as name=value in the order pid, sender, text, to, followed by the Password. Any change to
    ''' the URL parameters must be mirrored in StrMD5, or the signature will not match. Any reply
    ''' without an exception counts as success.
    ''' </summary>
    Friend Sub SendAs_SmSMir(ByRef MSG As String, ByRef IsError As Boolean, ByRef SUCCESS As Boolean, PB As MyWebClient, ID As String, Password2 As String, Password As String, MySMStext As String, SenderName As String)

        Try

            Try
                ServicePointManager.SecurityProtocol = CType(3072 Or 768 Or 192, SecurityProtocolType)
            Catch ex As Exception
            End Try

            Dim StrMD5 = ""
            Dim SMSTextParam = ""
            SMSTextParam = Cp1251ToUTF8(If(MyParams.AllSMSTranslit, Translit(MySMStext), MySMStext))
            StrMD5 = ID & "delivery.sendSmspid=" & Password2 & "sender=" & SenderName & "text=" & SMSTextParam.Replace("+", "%2B") & "to=" & ToAbonent.Replace("+", "%2B") & Password
            Dim Hash = ""
            Hash = GenerateMD5_UTF8(StrMD5).ToLower
            Dim URL = "http://api.my.sms-mir.ru/delivery.sendSms?pid=" & Password2 & "&sender=" & SenderName & "&text=" & SMSTextParam.Replace("+", "%2B") & "&to=" & ToAbonent.Replace("+", "%2B") & "&uid=" & ID & "&sig=" & Hash
            MSG = PB.DownloadMyString(URL, 10000)
            SUCCESS = True

            ProcessPayment(Usr)
        Catch ex As Exception
            MSG = ex.Message
            IsError = True

            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends through a MikroTik router's SMS tool over its API, using the router's stored login.
    ''' Numbers shorter than six characters count as success without sending. An unknown router GUID
    ''' is also reported as success and charged without any request.
    ''' </summary>
    Friend Sub SendAs_modem(ByRef MSG As String, ByRef SUCCESS As Boolean, PB As WebClient, TikGUID As Long, USB_PORT As String, MySMStext As String, Channel As Integer, Optional IsTest As Boolean = False)

        Try

            If ToAbonent.Length < 6 Then
                SUCCESS = True
                Return
            End If

            Dim MyTikIndex As Integer = -1
            MyTikIndex = FindIndexCore.FindTikIndexFromGUID(TikGUID)

            If MyTikIndex > -1 Then
                Dim PP As New MikroTik(TikGUID)
                PP.ParentGUID = TikGUID

                If Not IsNothing(PP.ConnectToMikroTik()) Then
                    Dim Log = MyParams.ConnectParams(MyTikIndex).Login
                    Dim Pass = MyParams.ConnectParams(MyTikIndex).Pass
                    Dim IP = MyParams.ConnectParams(MyTikIndex).IP

                    If PP.Login(Log, Pass) = False Then
                        PP.Close()
                    Else

                        If PP.Connected Then
                            SUCCESS = True
                            Dim newSMS = ""
                            ' The text is transliterated and "=" is replaced by a space, because
                            ' the API words take the form =name=value. It is then cut to 160
                            ' characters.
                            newSMS = Translit(MySMStext.Replace("=", " "))
                            If newSMS.Length > 160 Then newSMS = Mid(newSMS, 1, 160)
                            ToAbonent = ToAbonent.Trim
                            Dim List As New List(Of String)
                            List.Add("/tool/sms/send")
                            List.Add("=message=" & newSMS)
                            List.Add("=phone-number=" & ToAbonent)
                            ' The channel is added only for port names without "LTE" and for a
                            ' channel of 0 or more.
                            If Not USB_PORT.ToUpper.Contains("LTE") And Channel >= 0 Then List.Add("=channel=" & Channel)
                            List.Add("=port=" & USB_PORT.ToLower)
                            If IsTest Then WriteToLog("[dbg] Modem SMS: " & List.ToArray.MyJoin(Environment.NewLine), False)
                            PP.Send3(List)

                            Try
                                Dim Ret = PP.ReadToEnd(True)

                                If Ret.Count > 0 Then
                                    MSG = Ret(0)

                                    ' Only the first reply line is kept; a reply starting with
                                    ' !trap marks the send as failed.
                                    If MSG.StartsWith("!trap") Then SUCCESS = False
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try

                            ' A pause of about a second before closing, after the reply was read.
                            Thread.Sleep(999)
                            PP.Close()
                            Return
                        End If
                    End If
                End If

                ' Reached when the connection, login or connected check fails; the router client's
                ' error text becomes the reply.
                SUCCESS = False
                MSG = PP.ErrText
            Else
                ProcessPayment(Usr)
                SUCCESS = True
            End If
        Catch ex As Exception
            MSG = ex.Message
            ErrorToLog(ex)
            IsError = True
        End Try
    End Sub

    ''' <summary>
    ''' Sends directly to a serial GSM modem in PDU mode with AT commands. The text is split into
    ''' parts, each part's PDU is built as hex, and the modem's reply is read once after all parts
    ''' have been written. Numbers shorter than six characters count as success without sending.
    ''' </summary>
    Friend Sub SendAs_modem2(ByRef MSG As String, ByRef SUCCESS As Boolean, PB As WebClient, TikGUID As Long, USB_PORT As String, MySMStext As String, PinCode As String)

        Try

            If ToAbonent.Length < 6 Then
                SUCCESS = True
                Return
            End If

            Using port = New SerialPort()

                With port
                    .PortName = USB_PORT
                    .BaudRate = 9600
                    .Parity = Parity.None
                    .StopBits = StopBits.One
                    .DataBits = 8
                    ' The port runs at 9600 baud with 8 data bits, no parity, one stop bit and RTS
                    ' handshaking. Read and write timeouts of 10 s apply when the stream supports
                    ' them.
                    .Handshake = Handshake.RequestToSend
                    .DtrEnable = True
                    .RtsEnable = True
                    .NewLine = Environment.NewLine
                    .Open()

                    If .IsOpen Then
                        If .BaseStream.CanTimeout Then
                            .BaseStream.ReadTimeout = 10000
                            .BaseStream.WriteTimeout = 10000
                        End If

                        Dim str_in_buf As New StringBuilder
                        Dim PduArray As String = ""
                        If MyParams.AllSMSTranslit Then MySMStext = Translit(MySMStext)
                        Dim ToTranslit = CheckCyrulic(MySMStext)
                        Dim NeedSplit As Integer
                        Dim Lngth As Integer

                        ' Cyrillic text goes as UCS2, 70 characters alone or 67 per part; other
                        ' text goes as 7-bit, 160 alone or 152 per part. For example, 150 Cyrillic
                        ' characters give Ceiling(150/67) = 3 parts of 67, 67 and 16, and 200
                        ' Latin characters give 2 parts of 152 and 48.
                        If ToTranslit Then

                            If Not MySMStext.Length > 70 Then
                                NeedSplit = 1
                                Lngth = 70
                            Else
                                NeedSplit = CInt(Math.Ceiling(MySMStext.Length / 67))
                                Lngth = 67
                            End If
                        Else

                            If Not MySMStext.Length > 160 Then
                                NeedSplit = 1
                                Lngth = 160
                            Else
                                NeedSplit = CInt(Math.Ceiling(MySMStext.Length / 152))
                                Lngth = 152
                            End If
                        End If

                        Dim strTel As String = PrepareTel(ToAbonent.Trim.TrimStart("+"c))
                        Dim lastPosition As Integer = 1
                        ' The same random reference ties all parts of one message together. The
                        ' UCS2 path uses two hex digits and the 7-bit path four, in step with the
                        ' different header fields written below.
                        Dim SMSID_RND = If(ToTranslit, GetRandomString(2, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"), GetRandomString(4, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"))

                        For i = 0 To NeedSplit - 1
                            ' The part is sliced before the ё replacement, and the replacement
                            ' keeps the length, so the slicing stays aligned.
                            Dim MyNextText = Mid(MySMStext, lastPosition, Lngth).Replace("ё", "е")
                            lastPosition += Lngth
                            Dim temp_array As String = If(ToTranslit, AnsiToUCS(MyNextText), PDU7Bits(MyNextText))
                            Dim text As String = "00"
                            text &= If(NeedSplit <= 1, "11", "41")
                            text &= "0"
                            text &= i.ToString("X")
                            ' Number length in digits as two hex characters, so an 11-digit number
                            ' gives "0B".
                            Dim LenTel = ToAbonent.Trim.TrimStart("+"c).Length.ToString("X")
                            text &= New String("0"c, 2 - LenTel.Length) & LenTel
                            text &= "91"
                            text &= strTel
                            text &= "00"
                            text &= If(ToTranslit, "08", "00")

                            ' A single part states the user-data length as bytes for UCS2 (hex
                            ' characters / 2) and as the character count of the whole text for
                            ' 7-bit. Multi-part lengths add the header: a UCS2 part of 67
                            ' characters is 268 hex characters, so 134 + 6 = 140 gives "8C".
                            If NeedSplit = 1 Then
                                text &= "FF"
                                Dim sTextLen As String = If(ToTranslit, CInt(Math.Ceiling(Len(temp_array) / 2)).ToString("X"), Len(MySMStext).ToString("X"))
                                text &= New String("0"c, 2 - sTextLen.Length) & sTextLen
                            Else
                                Dim sTextLen As String = If(ToTranslit, CInt(Math.Ceiling(Len(temp_array) / 2 + 6)).ToString("X"), (Len(MyNextText) + 8).ToString("X"))
                                text &= New String("0"c, 2 - sTextLen.Length) & sTextLen
                                text &= If(ToTranslit, "05", "06")
                                text &= If(ToTranslit, "0003", "0804")
                                text &= SMSID_RND
                                text &= "0" & NeedSplit.ToString("X")
                                text &= "0" & (i + 1).ToString("X")
                            End If

                            text &= temp_array
                            ' AT+CMGS expects the length in bytes without the leading
                            ' service-centre octet, which is why the first two hex characters are
                            ' dropped before halving.
                            Dim TextLen As String = CStr(Math.Round((Len(text) - 2) / 2))
                            ' No reply is read between commands; the fixed pauses give the modem
                            ' time to process each line. Ctrl+Z (Chr 26) ends the PDU.
                            .Write("AT" & Environment.NewLine)
                            Thread.Sleep(777)
                            .Write("AT+CMGF=0" & Environment.NewLine)
                            Thread.Sleep(777)
                            .Write("AT+CMGS=" & TextLen & Environment.NewLine)
                            Thread.Sleep(777)

                            Try

                                ' Every command sequence is appended to GSM_Log.txt under the
                                ' configuration path; write failures are ignored so logging never
                                ' blocks sending.
                                IO.File.AppendAllLines(PreparePath(ConfPath & "\GSM_Log.txt"), {Now & " (send)", "AT", "AT+CMGF=0", "AT+CMGS=" & TextLen, text & Chr(26)})
                            Catch ex As Exception
                            End Try

                            .Write(text & Chr(26))
                            Thread.Sleep(777)
                        Next

                        .BaseStream.Flush()
                        Thread.Sleep(555)

                        ' Reading stops as soon as the input buffer is empty. The short pause
                        ' between lines lets slower replies arrive.
                        While .BytesToRead > 0
                            str_in_buf.AppendLine(.ReadLine())
                            Thread.Sleep(177)
                        End While

                        Try

                            IO.File.AppendAllLines(PreparePath(ConfPath & "\GSM_Log.txt"), {Now & " (ret)", str_in_buf.ToString})
                        Catch ex As Exception
                        End Try

                        ' When the reply contains Ctrl+Z, the text after the first one is taken as
                        ' the modem's answer; otherwise the whole reply is used.
                        Dim mymas = str_in_buf.ToString.Split(Chr(26))

                        If mymas.Length > 1 Then
                            MSG = mymas(1)
                        Else
                            MSG = mymas(0)
                        End If

                        .Close()
                        .Dispose()
                        SUCCESS = True
                        ' Any "ERROR" in the collected answer fails the whole message, since the
                        ' replies of all parts are read together.
                        If MSG.ToUpper.Contains("ERROR") Then SUCCESS = False
                    Else
                        MSG = "Can`t open port!"
                        SUCCESS = False
                    End If
                End With

                ' Charged once per message, regardless of how many parts were sent.
                If SUCCESS Then ProcessPayment(Usr)
            End Using
        Catch ex As Exception
            MSG = ex.Message

            ErrorToLog(ex, , True)
            IsError = True
        End Try
    End Sub

    ''' <summary>
    ''' Converts text to UCS2 hex with four digits per character, based on each character's ANSI
    ''' code from Asc. Codes 192 to 255 are shifted by 848, so 192 becomes 1040, written as "0410".
    ''' Other codes are written as their own value padded to four digits. Conversion errors are
    ''' logged and the hex built so far is returned.
    ''' </summary>
    Friend Function AnsiToUCS(S As String) As String
        Dim temp_array As New StringBuilder

        Try

            For i = 0 To S.Length - 1
                Dim tt = CByte(Asc(S(i)))

                If tt = 184 Then
                    temp_array.Append(451)
                ElseIf tt >= 192 And tt <= 255 Then
                    Dim next_sim = (tt + 848).ToString("X")
                    temp_array.Append(New String("0"c, 4 - next_sim.Length) & next_sim)
                ElseIf tt = 63 And Not S(i) = "?" Then
                    Dim a = System.Text.Encoding.Unicode.GetBytes(S(i))
                    Dim high As String = a(1).ToString("X")
                    Dim low As String = a(0).ToString("X")
                    temp_array.Append(New String("0"c, 2 - high.Length) & high & New String("0"c, 2 - low.Length) & low)
                Else
                    Dim next_sim = tt.ToString("X")
                    temp_array.Append(New String("0"c, 4 - next_sim.Length) & next_sim)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return temp_array.ToString
    End Function

    ''' <summary>
    ''' Swaps each pair of digits for the PDU address field, padding an odd-length number with F
    ''' first. For example, "12345" becomes "12345F" and then "2143F5".
    ''' </summary>
    Function PrepareTel(Tel As String) As String
        Dim result As String = ""

        Try
            If Len(Tel) Mod 2 = 1 Then Tel &= "F"

            For i = 0 To Len(Tel) - 1

                If i Mod 2 = 0 Then
                    result &= CStr(Tel(i + 1)) & CStr(Tel(i))
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Packs 7-bit characters into octets and returns them as hex. Each character is shifted right
    ''' by its position within the group of eight, minus one, and receives the low bits of the next
    ''' character shifted left into its top. Every eighth character is skipped because the octet
    ''' before it has already absorbed its bits. For "hi": 0x68 plus 0x69 shifted left by 7 gives
    ''' E8, then 0x69 shifted right by 1 gives 34, so the result is "E834".
    ''' </summary>
    Friend Function PDU7Bits(Txt As String) As String 'latin
        Dim TempText As String = ""
        Dim TempSim As Byte
        Dim PlusSim As Byte
        Dim result As String = ""

        Try

            For i = 0 To Len(Txt) - 1

                If (i + 1) Mod 8 = 0 Then Continue For
                TempText = Mid(Txt, i + 1, 1)
                TempSim = CByte(Asc(TempText(0)))
                If (i + 1) Mod 8 > 1 Then TempSim = shr(TempSim, CByte((i + 1) Mod 8 - 1))

                If i < Len(Txt) - 1 Then
                    TempText = Mid(Txt, i + 2, 1)
                    PlusSim = CByte(Asc(TempText(0)))
                Else
                    PlusSim = 0
                End If

                PlusSim = shl(PlusSim, CByte(8 - (i + 1) Mod 8))
                Dim Ret As String = CByte(TempSim + PlusSim).ToString("X")
                result &= New String("0"c, 2 - Ret.Length) & Ret
            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Left shift of a byte with the amount masked to 0–7; bits moved past the top of the byte are
    ''' lost, which PDU7Bits relies on to keep only the low bits of the next character.
    ''' </summary>
    Function shl(Value As Byte, Shift As Byte) As Byte
        Dim [MyBit] As Byte

        Try
            [MyBit] = CByte(Value << 1)
            Return CByte(Value << (Shift And 7))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Right shift of a byte with the amount masked to 0–7, used by PDU7Bits to drop the bits
    ''' already packed into the previous octet.
    ''' </summary>
    Function shr(Value As Byte, Shift As Byte) As Byte
        Dim [MyBit] As Byte

        Try
            [MyBit] = CByte(Value >> 1)
            Return CByte(Value >> (Shift And 7))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Return 0
    End Function

End Class
End Namespace
