' The messages the server's console sends: in this process.
Partial Module Core

    ''' <summary>
    ''' Puts an SMS in the SMS queue (MyParams.SMS_Stack), which the SMS monitor sends.
    ''' </summary>
    Friend Sub QueueSMS(SMS_Info As Settings.SMS_SEND_INFO)
        MyParams.SMS_Stack.Add(SMS_Info)
    End Sub

    ''' <summary>
    ''' The SMS settings window's reading of the server's SMS settings: this console holds them
    ''' already (MyParams is the server's).
    ''' </summary>
    Friend Sub ReadSMSParams()
    End Sub

End Module
