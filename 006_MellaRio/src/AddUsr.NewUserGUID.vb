Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The short GUID drawn for a client being added, before the client exists.
    ''' </summary>
    Friend Property GUIDforNewUser As Long
        Get
            Return _GUIDforNewUser
        End Get
        Set(value As Long)
            _GUIDforNewUser = value
        End Set
    End Property

End Class
