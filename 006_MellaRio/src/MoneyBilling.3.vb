Partial Public Class MoneyBilling
    Inherits Form

    ''' <summary>
    ''' The rows of the clients list (UsrList2) in list order: a User or a MoneyAccountInfo each.
    ''' </summary>
    Friend Property ClientsList As List(Of Object)
        Get
            Return _ClientsList
        End Get
        Set(value As List(Of Object))
            _ClientsList = value
        End Set
    End Property

    ''' <summary>
    ''' State 1 disables the six filter buttons while a list is being built; any other state enables
    ''' them again.
    ''' </summary>
    Friend Sub DisableALL(ByVal State As Integer)
        Dim Enable As Boolean = State <> 1
        For Each B As Button In New Button() {Button1, Button2, Button3, Button4, Button5, Button6}
            B.Enabled = Enable
        Next
    End Sub

End Class
