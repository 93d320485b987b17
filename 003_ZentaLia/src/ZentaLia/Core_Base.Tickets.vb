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

End Module
