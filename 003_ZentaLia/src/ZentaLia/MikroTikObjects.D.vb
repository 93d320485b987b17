Namespace ZentaLia
Partial Class MikroTikObjects
    ''' <summary>
    ''' Whether the router's last connection succeeded: the API session is logged in.
    ''' </summary>
    Friend ReadOnly Property LastConnectState As Boolean
        Get
            If IsNothing(MTik) Then Return False
            Return MTik.LogedIn
        End Get
    End Property
    ''' <summary>
    ''' The billing's address-list entries last read from this router.
    ''' </summary>
    Friend AddressListsGlobalData As New List(Of MTRI)
End Class
End Namespace
