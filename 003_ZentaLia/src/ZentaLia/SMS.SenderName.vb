Namespace ZentaLia
Partial Class SMS
    ''' <summary>
    ''' The sender name the caller gives the message (the card's own is the one sent).
    ''' </summary>
    Friend SenderName As String = ""
End Class
End Namespace
