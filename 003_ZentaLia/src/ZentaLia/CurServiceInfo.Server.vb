' The server's part of a client's service (the class is the console's CurServiceInfo.vb, linked):
' the client it belongs to and its block together with the client.
Partial Class CurServiceInfo
    ''' <summary>
    ''' The client the service belongs to.
    ''' </summary>
    Friend Parent As User
    ''' <summary>
    ''' Set by ProsessServiceStatus while a service that is blocked with its client belongs to a
    ''' stopped client.
    ''' </summary>
    Friend BlockedWithClient As Boolean

    Sub New(Parent_ As User, DstGUID_ As Long, LastFeeDate_ As DateTime, PlanedState_ As String,
            CurPays_ As Long, StartDate_ As DateTime, Tag_ As String, PlanedDisableDate_ As DateTime)
        Me.New(DstGUID_, LastFeeDate_, PlanedState_, CurPays_, StartDate_, Tag_)
        Parent = Parent_
        PlanedDisableDate = PlanedDisableDate_
    End Sub

    ''' <summary>
    ''' The stored form of BlockedWithNoMoney, as the configuration loads it.
    ''' </summary>
    Friend Property _BlockedWithNoMoney As Boolean
        Get
            Return BlockedWithNoMoney
        End Get
        Set(value As Boolean)
            BlockedWithNoMoney = value
        End Set
    End Property

    ''' <summary>
    ''' True while the service is blocked: for lack of money, or with its stopped client.
    ''' </summary>
    Friend ReadOnly Property BlockedWithNoMoney2 As Boolean
        Get
            Return BlockedWithNoMoney Or BlockedWithClient
        End Get
    End Property

    ''' <summary>
    ''' Follows the client's state: a service that is blocked with its client (BlockWithClient)
    ''' is blocked while the client is stopped.
    ''' </summary>
    Friend Sub ProsessServiceStatus()
        Try
            Dim Srv = DstService
            If IsNothing(Srv) Or IsNothing(Parent) Then Exit Sub
            BlockedWithClient = Srv.BlockWithClient AndAlso Not Parent.Billing.StatusON
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Class
