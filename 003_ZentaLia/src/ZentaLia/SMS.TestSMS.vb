Namespace ZentaLia
Partial Class SMS

    ''' <summary>
    ''' The gateways SendSMS can send through.
    ''' </summary>
    Private Shared ReadOnly SendableCards As SMScard() = {SMScard.smspilot_ru, SMScard.smsclub_mobi, SMScard.bulksms_md, SMScard.usbmodem, SMScard.usbmodem2, SMScard.sms_mir_ru, SMScard.customapi, SMScard.sms1000, SMScard.Express_Sms_ru, SMScard.Mobipace_com, SMScard.Eskiz_uz}

    ''' <summary>
    ''' Sends one message through SendSMS to test a card: the card being edited (the Test* fields,
    ''' its gateway named by TestCardName, e.g. "sms-mir.ru") or, with no TestCardName, the card in
    ''' APIKey. The number is ToAbonent (the administrator's when empty); the text is the gateway's
    ''' or card's name. The outcome goes to the SMS log as for every message.
    ''' </summary>
    Friend Sub TestSMS()
        Try
            Dim Card As SMSCardsInfo = APIKey
            If TestCardName.Length > 0 Then
                Dim CT As SMScard = CType([Enum].Parse(GetType(SMScard), TestCardName.Replace(".", "_").Replace("-", "_"), True), SMScard)
                Card = New SMSCardsInfo(TestCardName, TestLogin, 0, CT, TestPass, TestTiks, TestPort, TestPass2, 0, False, CInt(Val(TestModemChannel)), False, New List(Of SMSCardsInfo.HTTP_Header_Info), "", "")
                Card.PinCode = TestPinCode
                Card.POST_Query = Test_POST_Query
            End If
            If IsNothing(Card) Then Exit Sub
            If Array.IndexOf(SendableCards, Card.CardType) < 0 Then
                WriteToLog("SMS test: sending through " & [Enum].GetName(GetType(SMScard), Card.CardType) & " is not available", False)
                Exit Sub
            End If
            If ToAbonent.Length = 0 Then ToAbonent = MyParams.AdminsTel
            SMSText = If(TestCardName.Length > 0, TestCardName, Card.Name)
            TestCard = Card
            APIKey = Card
            SendSMS()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The delivery status of the messages sent through the card in APIKey. No gateway's status
    ''' request is known here, so the call reports that it is not available.
    ''' </summary>
    Friend Sub GetSMSInfo()
        Try
            If IsNothing(APIKey) Then Exit Sub
            WriteToLog("SMS status: not available for " & [Enum].GetName(GetType(SMScard), APIKey.CardType), False)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
