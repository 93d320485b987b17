Namespace ZentaLia
''' <summary>
''' The clients' counts the services tab of the lists window shows beside each service, turbo,
''' promised payment and reservation, from the clients the console holds (public: the tab reads
''' them late-bound).
''' </summary>
Partial Class Settings

    Partial Class CustomServiceInfo
        ''' <summary>
        ''' The clients who have the service.
        ''' </summary>
        Public ReadOnly Property UsersCount As Integer
            Get
                Return FindUSRsIndexFromService(GUID).Count
            End Get
        End Property

        ''' <summary>
        ''' The service's units the clients have: each client's multiplier, 1 where he has none.
        ''' </summary>
        Public ReadOnly Property UsersCount2 As Single
            Get
                Dim N As Single = 0
                For Each U As User In UsersArray.ToArray
                    For Each CS As CurServiceInfo In U.Billing.CurServices
                        If CS.DstGUID = GUID Then N += If(CS.StockMultiplier + CS.PayMultiplier >= 0.00001, CS.StockMultiplier + CS.PayMultiplier, 1)
                    Next
                Next
                Return N
            End Get
        End Property
    End Class

    Partial Class TurboInfo
        ''' <summary>
        ''' The clients whose turbo this is, on now.
        ''' </summary>
        Public ReadOnly Property UsersCount As Integer
            Get
                Return UsersArray.ToArray.Count(Function(U) IsTurbo(U, GUID))
            End Get
        End Property
    End Class

    Partial Class DelayedFeeInfo
        ''' <summary>
        ''' The clients on this promised payment now.
        ''' </summary>
        Public ReadOnly Property UsersCount As Integer
            Get
                Return UsersArray.ToArray.Count(Function(U) IsPromisedPay(U, GUID))
            End Get
        End Property
    End Class

    Partial Class ReservingInfo
        ''' <summary>
        ''' The clients on this reservation now.
        ''' </summary>
        Public ReadOnly Property UsersCount As Integer
            Get
                Return UsersArray.ToArray.Count(Function(U) IsReserving(U, GUID))
            End Get
        End Property
    End Class
End Class
End Namespace
