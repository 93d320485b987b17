' The tickets window's jobs as the server's console does them: in this process.
Partial Module Core

    ''' <summary>
    ''' Sends an SMS with this text to the technician through the first SMS card, on its own
    ''' thread.
    ''' </summary>
    Friend Sub SendSMSToMaster(Master As Settings.MasterInfo, Text As String)
        Dim sms As New SMS()
        sms.SenderName = MyParams.SMSInformer.SMSSenderName
        If MyParams.SMSCards.Count > 0 Then sms.APIKey = MyParams.SMSCards(0)
        sms.SMSText = Text
        sms.NoShowWindow = True
        sms.ToAbonent = Master.Tel
        ' Sending runs on its own thread, so the click returns at once and this form does not
        ' see the result.
        Dim T As New System.Threading.Thread(AddressOf sms.SendSMS)
        T.Start()
    End Sub

    ''' <summary>
    ''' The technicians' window (add, edit, remove).
    ''' </summary>
    Friend Sub ShowMasters()
        Dim mf As Masters = New Masters
        mf.ShowDialog()
        mf.Dispose()
        mf = Nothing
    End Sub

    ''' <summary>
    ''' Sends a test SMS to Tel through the card the SMS card window describes.
    ''' </summary>
    Friend Sub TestSMSCard(Card As AddSMSCard, Tel As String)
        Dim mSms As New SMS
        mSms.ToAbonent = Tel
        mSms.CardType = Card.CardType.SelectedIndex
        mSms.TestLogin = Card.LoginText.Text
        mSms.TestPass = Card.PassText.Text
        mSms.TestPass2 = Card.PassText2.Text
        mSms.TestCardName = Card.CardName
        mSms.TestPort = Card.PORT.Text
        mSms.TestPinCode = Card.PinCode.Text
        mSms.Test_POST_Query = Card.POST_Query.Text
        Dim indx = FindTikIndex(Card.Tiks.Text, -1, True)
        If indx > -1 Then
            mSms.TestTiks = MyParams.ConnectParams(indx).GUID
        End If
        mSms.TestModemChannel = Card.ModemChannel.Text
        ' The test send runs off the UI thread, so the dialog stays responsive while it runs.
        Dim th As New System.Threading.Thread(AddressOf mSms.TestSMS)
        th.SetApartmentState(Threading.ApartmentState.STA)
        th.Start()
    End Sub

End Module
