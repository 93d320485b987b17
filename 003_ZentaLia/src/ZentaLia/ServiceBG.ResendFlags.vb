Namespace ZentaLia
Partial Class ServiceBG

    ''' <summary>
    ''' Queues Cmd with each of Params as a field (Chr(1) before each), as the handlers call it
    ''' with the fields listed one by one.
    ''' </summary>
    Friend Sub Send(ConnectedAgent As Settings.ConnectedTerminalInfo, Cmd As String, ParamArray Params() As String)
        Send(ConnectedAgent, Cmd, Params, False)
    End Sub

    ''' <summary>
    ''' Set to have the listeners of the consoles and the API (MikroREMOTE, PHP API) started again.
    ''' </summary>
    Friend NeedToRestart As Boolean = False
    ''' <summary>
    ''' Set to end the loop of the terminals' transport thread (GoTCPTransport).
    ''' </summary>
    Friend NeedToRestart2 As Boolean = False
    ''' <summary>
    ''' Set to have the memory cleaned up once a PHP terminal has been removed.
    ''' </summary>
    Friend ClearAfterUS As Boolean = False

#Region "Lists to send to the consoles again (the flags of CheckResend)"
    Friend Property NeeedToResend_Bonuses As Boolean
        Get
            Return NeedToResend_Bonuses
        End Get
        Set(value As Boolean)
            NeedToResend_Bonuses = value
        End Set
    End Property
    Friend Property NeeedToResend_DelayedFees As Boolean
        Get
            Return NeedToResend_DelayedFees
        End Get
        Set(value As Boolean)
            NeedToResend_DelayedFees = value
        End Set
    End Property
    Friend Property NeeedToResend_Denys As Boolean
        Get
            Return NeedToResend_Denys
        End Get
        Set(value As Boolean)
            NeedToResend_Denys = value
        End Set
    End Property
    Friend Property NeeedToResend_Groups As Boolean
        Get
            Return NeedToResend_Groups
        End Get
        Set(value As Boolean)
            NeedToResend_Groups = value
        End Set
    End Property
    Friend Property NeeedToResend_Lans As Boolean
        Get
            Return NeedToResend_Lans
        End Get
        Set(value As Boolean)
            NeedToResend_Lans = value
        End Set
    End Property
    Friend Property NeeedToResend_Masters As Boolean
        Get
            Return NeedToResend_Masters
        End Get
        Set(value As Boolean)
            NeedToResend_Masters = value
        End Set
    End Property
    Friend Property NeeedToResend_Reservs As Boolean
        Get
            Return NeedToResend_Reservs
        End Get
        Set(value As Boolean)
            NeedToResend_Reservs = value
        End Set
    End Property
    Friend Property NeeedToResend_Scripts As Boolean
        Get
            Return NeedToResend_Scripts
        End Get
        Set(value As Boolean)
            NeedToResend_Scripts = value
        End Set
    End Property
    Friend Property NeeedToResend_Services As Boolean
        Get
            Return NeedToResend_Services
        End Get
        Set(value As Boolean)
            NeedToResend_Services = value
        End Set
    End Property
    Friend Property NeeedToResend_Statuses As Boolean
        Get
            Return NeedToResend_Statuses
        End Get
        Set(value As Boolean)
            NeedToResend_Statuses = value
        End Set
    End Property
    Friend Property NeeedToResend_Tarifs As Boolean
        Get
            Return NeedToResend_Tarifs
        End Get
        Set(value As Boolean)
            NeedToResend_Tarifs = value
        End Set
    End Property
    Friend Property NeeedToResend_Telnets As Boolean
        Get
            Return NeedToResend_Telnets
        End Get
        Set(value As Boolean)
            NeedToResend_Telnets = value
        End Set
    End Property
    Friend Property NeeedToResend_Templates As Boolean
        Get
            Return NeedToResend_Templates
        End Get
        Set(value As Boolean)
            NeedToResend_Templates = value
        End Set
    End Property
    Friend Property NeeedToResend_Turbos As Boolean
        Get
            Return NeedToResend_Turbos
        End Get
        Set(value As Boolean)
            NeedToResend_Turbos = value
        End Set
    End Property
    Friend Property NeeedToUpdate_LiqPays As Boolean
        Get
            Return NeedToUpdate_LiqPays
        End Get
        Set(value As Boolean)
            NeedToUpdate_LiqPays = value
        End Set
    End Property
#End Region

End Class
End Namespace
