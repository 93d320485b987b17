Namespace ZentaLia
Partial Friend Class DHCPpool
    ''' <summary>
    ''' Set when the pool changed and the web cabinet must get it again (NewWeb).
    ''' </summary>
    Friend NeedToSync As Boolean = False
End Class
End Namespace
