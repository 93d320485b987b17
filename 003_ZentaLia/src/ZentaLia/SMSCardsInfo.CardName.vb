Namespace ZentaLia
Partial Friend Class SMSCardsInfo
    ''' <summary>
    ''' The channel's name as the list shows it (Name).
    ''' </summary>
    Friend Property CardName As String
        Get
            Return Name
        End Get
        Set(value As String)
            Name = value
        End Set
    End Property
End Class
End Namespace
