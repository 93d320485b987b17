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

''' <summary>
''' Whether a PPP record was found on a router, and the router's GUID.
''' </summary>
Friend Class IDsAndTiks5
    Friend State As Boolean
    Friend TikName As Long

    Friend Sub New(State_ As Boolean, TikName_ As Long)
        State = State_
        TikName = TikName_
    End Sub
End Class
End Namespace
