' The messages the remote console sends: through the server.
Partial Module Core

    ''' <summary>
    ''' Puts an SMS in the server's SMS queue (ADD_SMS), which the server's SMS monitor sends.
    ''' </summary>
    Friend Sub QueueSMS(SMS_Info As Settings.SMS_SEND_INFO)
        ' A 15-digit random number always fits in a Long, even with a leading zero. The trailing
        ' True is sent as text.
        Dim SMSIDLong As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        SVC_Connector.CMD_Stack.Add("ADD_SMS" & Chr(1) & SMSIDLong & Chr(1) & SLC3.Get_SMS_STACK_XMLstring(SMS_Info) & Chr(1) & True)
    End Sub

    ''' <summary>
    ''' Asks the server for its SMS settings (GET_SMS_PARAMS) and waits for them: its answer
    ''' SET_SMS_PARAMS puts them in MyParams.
    ''' </summary>
    Friend Sub ReadSMSParams()
        Dim Request As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        SVC_Connector.CMD_Stack.Add("GET_SMS_PARAMS" & Chr(1) & Request)
        GetWaiter(Request)
    End Sub

End Module
