Namespace ZentaLia
Partial Class ADD_Tarif
    ''' <summary>
    ''' The tariff puts its clients on the balancing group.
    ''' </summary>
    Friend Property GroupOnBallance As Boolean
        Get
            Return _GroupOnBallance
        End Get
        Set(value As Boolean)
            _GroupOnBallance = value
        End Set
    End Property
End Class
End Namespace
