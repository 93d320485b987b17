Imports Newtonsoft.Json.Linq

' Payment services: fiscal receipts of a client's payment through the online cash services
' (InitPRO, KIT online, Business.ru), and transfers from the QIWI wallet.
' Receipts: each returns the service's id of the receipt, or "-1" when it was not taken; a
' first try that fails goes to MyParams.LostReceipts, which States_BG.CheckLostReceipts tries
' again (FromLostQueue set).
Partial Module Core

    Private Function ReceiptParam(Payment As PaymentTypeInfo, Key As String, Optional DefValue As String = "") As String
        If Not IsNothing(Payment) AndAlso Payment.Params.ContainsKey(Key) AndAlso Not IsNothing(Payment.Params(Key)) Then
            Dim V As String = CStr(Payment.Params(Key)).Trim
            If V.Length > 0 Then Return V
        End If
        Return DefValue
    End Function

    Private Function ReceiptNotTaken(Kind As PaymentTypeID, Usr As User, Payment As PaymentTypeInfo, PaySize As Single, Cashier As CashierInfo, IsOnline As Boolean, FromLostQueue As Boolean, Why As String) As String
        WriteToLog("[" & Kind.ToString & "] receipt of " & Usr.Autorize.Client & " (" & PaySize & "): " & Why, True)
        If Not FromLostQueue Then MyParams.LostReceipts.Add(New LostReceiptInfo(Payment, Cashier, Usr, PaySize, IsOnline, Kind))
        Return "-1"
    End Function

    ''' <summary>
    ''' InitPRO (API v4): a token from the account (InitPROappID, InitPROsecret), then a "sell"
    ''' receipt in the group InitPROGroupCode for the company (InitPRO_INN, InitPRO_SNO,
    ''' InitPRO_Email, PaySite as the place of payment), one item: the client's tariff at PaySize,
    ''' VAT InitPRO_VAT; paid electronically when IsOnline, else in cash.
    ''' </summary>
    Friend Function CreateInitPROreceipt(Usr As User, Payment As PaymentTypeInfo, PaySize As Single, Optional Cashier As CashierInfo = Nothing, Optional IsOnline As Boolean = True, Optional FromLostQueue As Boolean = False) As String
        Try
            Const Base As String = "https://kassa.initpro.ru/lk/api/v4/"
            Dim Login As New JObject From {{"login", ReceiptParam(Payment, "InitPROappID")}, {"pass", ReceiptParam(Payment, "InitPROsecret")}}
            Dim Token As String = CStr(JObject.Parse(POSTWebRequest(Base & "getToken", Login.ToString, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, True))("token"))
            If String.IsNullOrEmpty(Token) Then Return ReceiptNotTaken(PaymentTypeID.InitPRO, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, "no token")

            Dim Sum As Decimal = Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)
            Dim Client As New JObject
            If Usr.PersonalInfo.Mail.Length > 0 Then Client("email") = Usr.PersonalInfo.Mail Else Client("phone") = Usr.PersonalInfo.MobileTel
            Dim Item As New JObject From {{"name", Usr.Billing.Tarif.Name}, {"price", Sum}, {"quantity", 1}, {"sum", Sum},
                                          {"payment_method", "full_payment"}, {"payment_object", "service"},
                                          {"vat", New JObject From {{"type", ReceiptParam(Payment, "InitPRO_VAT", "none")}}}}
            Dim Receipt As New JObject From {
                {"client", Client},
                {"company", New JObject From {{"email", ReceiptParam(Payment, "InitPRO_Email")}, {"sno", ReceiptParam(Payment, "InitPRO_SNO")}, {"inn", ReceiptParam(Payment, "InitPRO_INN")}, {"payment_address", MyParams.PaySite}}},
                {"items", New JArray(Item)},
                {"payments", New JArray(New JObject From {{"type", If(IsOnline, 1, 0)}, {"sum", Sum}})},
                {"total", Sum}}
            Dim Sell As New JObject From {{"external_id", Usr.Autorize.ShortGUID & "_" & DateToUNIXtime(Now.ToUniversalTime)}, {"receipt", Receipt}, {"timestamp", Now.ToString("dd.MM.yyyy HH:mm:ss")}}
            Dim Answer As JObject = JObject.Parse(POSTWebRequest(Base & ReceiptParam(Payment, "InitPROGroupCode") & "/sell", Sell.ToString, {"Token", Token}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, True))
            If MyParams.InitPROLogs Then WriteToLog("[InitPRO] " & Answer.ToString(Newtonsoft.Json.Formatting.None), True)
            Dim UUID As String = CStr(Answer("uuid"))
            If String.IsNullOrEmpty(UUID) Then Return ReceiptNotTaken(PaymentTypeID.InitPRO, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, Answer.ToString(Newtonsoft.Json.Formatting.None))
            Return UUID
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ReceiptNotTaken(PaymentTypeID.InitPRO, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' KIT online: a SendCheck request signed with MD5(CompanyId, password, request id) of the
    ''' account (KITonlineCompanyID, KITonlineUserLogin, KITonlinePassword), one subject: the
    ''' client's tariff at PaySize (in kopecks), tax KITonline_VAT, tax system KITonline_SNO.
    ''' </summary>
    Friend Function CreateKITonlineReceipt(Usr As User, Payment As PaymentTypeInfo, PaySize As Single, Optional Cashier As CashierInfo = Nothing, Optional IsOnline As Boolean = True, Optional FromLostQueue As Boolean = False) As String
        Try
            Dim CompanyID As String = ReceiptParam(Payment, "KITonlineCompanyID")
            Dim RequestID As String = Usr.Autorize.ShortGUID & "_" & DateToUNIXtime(Now.ToUniversalTime)
            Dim Kop As Long = CLng(Math.Round(CDec(PaySize) * 100, 0, MidpointRounding.AwayFromZero))
            Dim Request As New JObject From {{"CompanyId", CompanyID}, {"UserLogin", ReceiptParam(Payment, "KITonlineUserLogin")},
                                             {"Sign", GenerateMD5_UTF8(CompanyID & ReceiptParam(Payment, "KITonlinePassword") & RequestID)},
                                             {"RequestId", RequestID}}
            Dim Check As New JObject From {
                {"CheckId", RequestID},
                {"TaxSystemType", ReceiptParam(Payment, "KITonline_SNO", "0")},
                {"CalculationType", 1},
                {"Sum", Kop},
                {"Email", Usr.PersonalInfo.Mail},
                {"Phone", Usr.PersonalInfo.MobileTel},
                {"Pay", New JObject From {{"CashSum", If(IsOnline, 0, Kop)}, {"EMoneySum", If(IsOnline, Kop, 0)}}},
                {"Subjects", New JArray(New JObject From {{"SubjectName", Usr.Billing.Tarif.Name}, {"Price", Kop}, {"Quantity", 1}, {"Tax", ReceiptParam(Payment, "KITonline_VAT", "6")}})}}
            Dim Answer As JObject = JObject.Parse(POSTWebRequest("https://api.kit-invest.ru/WebService.svc/SendCheck", New JObject From {{"Request", Request}, {"Check", Check}}.ToString, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, True))
            If MyParams.KITonlineLogs Then WriteToLog("[KITonline] " & Answer.ToString(Newtonsoft.Json.Formatting.None), True)
            If CStr(Answer("ResultCode")) <> "0" Then Return ReceiptNotTaken(PaymentTypeID.KITonline, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, Answer.ToString(Newtonsoft.Json.Formatting.None))
            Return RequestID
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ReceiptNotTaken(PaymentTypeID.KITonline, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Business.ru online receipts: a token for the application (BusinessRUappID, requests signed
    ''' with MD5(body, BusinessRUsecret)), then a printCheck command: the client's tariff at
    ''' PaySize, VAT BusinessRU_NDS when BusinessRUuseNDS is set, paid cashless when IsOnline; the
    ''' author is the cashier's public name.
    ''' </summary>
    Friend Function CreateBusinessRUreceipt(Usr As User, Payment As PaymentTypeInfo, PaySize As Single, Optional Cashier As CashierInfo = Nothing, Optional IsOnline As Boolean = True, Optional FromLostQueue As Boolean = False) As String
        Try
            Const Base As String = "https://check.business.ru/open-api/v1/"
            Dim AppID As String = ReceiptParam(Payment, "BusinessRUappID")
            Dim Secret As String = ReceiptParam(Payment, "BusinessRUsecret")
            Dim TokenReq As New JObject From {{"app_id", AppID}, {"nonce", GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})}}
            Dim TokenBody As String = TokenReq.ToString(Newtonsoft.Json.Formatting.None)
            Dim Token As String = CStr(JObject.Parse(POSTWebRequest(Base & "Token/?app_id=" & Uri.EscapeDataString(AppID) & "&nonce=" & CStr(TokenReq("nonce")), "", {"sign", GenerateMD5_UTF8(TokenBody & Secret)}, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON, True))("token"))
            If String.IsNullOrEmpty(Token) Then Return ReceiptNotTaken(PaymentTypeID.BusinessRU, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, "no token")

            Dim Sum As Decimal = Math.Round(CDec(PaySize), 2, MidpointRounding.AwayFromZero)
            Dim UseNDS As Boolean = ReceiptParam(Payment, "BusinessRUuseNDS", "0") = "1" OrElse ReceiptParam(Payment, "BusinessRUuseNDS").ToLower = "true"
            Dim Good As New JObject From {{"count", 1}, {"price", Sum}, {"sum", Sum}, {"name", Usr.Billing.Tarif.Name}}
            If UseNDS Then Good("nds_value") = ReceiptParam(Payment, "BusinessRU_NDS", "0") Else Good("nds_not_apply") = True
            Dim Command As New JObject From {
                {"c_num", Usr.Autorize.ShortGUID & "_" & DateToUNIXtime(Now.ToUniversalTime)},
                {"author", If(IsNothing(Cashier), "", Cashier.PublicName)},
                {"smsEmail54FZ", If(Usr.PersonalInfo.Mail.Length > 0, Usr.PersonalInfo.Mail, Usr.PersonalInfo.MobileTel)},
                {"payed_cash", If(IsOnline, 0D, Sum)},
                {"payed_cashless", If(IsOnline, Sum, 0D)},
                {"goods", New JArray(Good)}}
            Dim Body As String = New JObject From {{"app_id", AppID}, {"command", Command}, {"nonce", GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})}, {"token", Token}, {"type", "printCheck"}}.ToString(Newtonsoft.Json.Formatting.None)
            Dim Answer As JObject = JObject.Parse(POSTWebRequest(Base & "Command", Body, {"sign", GenerateMD5_UTF8(Body & Secret)}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, True))
            If MyParams.BusinessLogs Then WriteToLog("[BusinessRU] " & Answer.ToString(Newtonsoft.Json.Formatting.None), True)
            Dim ID As String = CStr(Answer("command_id"))
            If String.IsNullOrEmpty(ID) Then Return ReceiptNotTaken(PaymentTypeID.BusinessRU, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, Answer.ToString(Newtonsoft.Json.Formatting.None))
            Return ID
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ReceiptNotTaken(PaymentTypeID.BusinessRU, Usr, Payment, PaySize, Cashier, IsOnline, FromLostQueue, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Sum from the QIWI wallet (token QiwiToken) to the mobile phone Phone: the phone's
    ''' operator is looked up, then the payment is made to it. True when QIWI accepts it; the
    ''' client Usr (if given), from whose account the transfer is made, is then charged Sum.
    ''' </summary>
    Friend Function SendMoneyFromQiwi(Phone As String, Sum As Single, Usr As User) As Boolean
        Try
            Dim Digits As String = PrepareMobTel(Phone)
            If Digits.Length < 10 OrElse Sum <= 0 Then Return False
            Dim Detect As JObject = JObject.Parse(POSTWebRequest("https://qiwi.com/mobile/detect.action", "phone=" & Uri.EscapeDataString("+" & Digits), Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, True))
            If CStr(Detect.SelectToken("code.value")) <> "0" Then
                WriteToLog("[QIWI] " & Detect.ToString(Newtonsoft.Json.Formatting.None), True)
                Return False
            End If
            Dim Amount As Decimal = Math.Round(CDec(Sum), 2, MidpointRounding.AwayFromZero)
            Dim Pay As New JObject From {
                {"id", CStr(CLng((Date.UtcNow - New Date(1970, 1, 1)).TotalMilliseconds))},
                {"sum", New JObject From {{"amount", Amount}, {"currency", "643"}}},
                {"paymentMethod", New JObject From {{"type", "Account"}, {"accountId", "643"}}},
                {"fields", New JObject From {{"account", Digits.Substring(Digits.Length - 10)}}}}
            Dim Answer As JObject = JObject.Parse(POSTWebRequest("https://edge.qiwi.com/sinap/api/v2/terms/" & CStr(Detect("message")) & "/payments", Pay.ToString, {"Authorization", "Bearer " & If(MyParams.QiwiToken, "").Trim, "Accept", "application/json"}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, True))
            WriteToLog("[QIWI] " & Answer.ToString(Newtonsoft.Json.Formatting.None), False)
            If CStr(Answer.SelectToken("transaction.state.code")) <> "Accepted" Then Return False
            If Not IsNothing(Usr) Then Usr.Billing.Money = Math.Round(CDec(Usr.Billing.Money) - Amount, 2, MidpointRounding.AwayFromZero)
            Return True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function


End Module
