' Each new SMSMonitor starts with an empty SMS_Stack list of SMS_SEND_INFO entries.
Namespace ZentaLia
Partial Class SMSMonitor
    Public Sub New()
        SMS_Stack = New List(Of Settings.SMS_SEND_INFO)
    End Sub
End Class

End Namespace
