Imports System.Collections.ObjectModel

Partial Public Class API

    Partial Public Class Client

        Partial Public Class BillingInfo
            Private Parent As Client
            Friend _Money, _SpentMoney, _PromisePaymentPrevSize, _PromisePaymentPrevCost, _PersonalCredit, _PersonalFee As Single
            Friend _Tariff, _NextTariff As Tariff
            Friend _Group As Group
            Friend _LastCashAdd, _CreationDate, _ArchivedDate, _StopedDate, _RemovedDate, _NextTariffChangeDate, _LastFeeDate, _LastFeeDate2, _StartDate, _StopDate, _StartedDate, _CurrTariffActivated, _PromisedPaymentLastDate, _CanStopReservingAt As Date
            Friend _Services As List(Of ConnectedServiceInfo)
            Friend _ScheduledPaying As List(Of ScheduledPayingInfo)
            Friend _TurboGUID, _PromisedPaymentGUID, _ReservingGUID As Long
            Friend _DaysToStop As Integer
            Friend _PersonalCreditAlgoritm As PersonalCreditAlgoritmType
            Friend _PersonalFeeAlgoritm As PersonalFeeAlgoritmType
            Friend _AutoPromisePayment As Boolean
            Friend _BallancingInterface As Dictionary(Of MikroTik, String)
            Friend _DefaultInterface, _WAN_Interface As LANInterface
            Friend _MoneyAccount As MoneyAccountInfo
            Public SpeedLimits As SpeedLimitsInfo
            Public MonthTrafLimits As MonthLimitsInfo
            Public DayTrafLimits As DayLimitsInfo

            ''' <summary>
            ''' After a change the server accepted, the client is loaded again (with AutoUpdate),
            ''' so Parent.Billing holds the server's new values.
            ''' </summary>
            Private Function Changed(Result As Boolean) As Boolean
                If Result And Parent.API_Parent.AutoUpdate Then Parent.API_Parent.RefreshMe(Parent, False)
                Return Result
            End Function

            Public ReadOnly Property Money As Single
                Get
                    Parent.CheckRefresh()
                    Return _Money
                End Get
            End Property

            ''' <summary>
            ''' A payment of Summ to the client's balance.
            ''' </summary>
            Public Function AddCash(Summ As Single, Comment As String, Optional ZeroBalance As Boolean = False, Optional StartOn1st As Boolean = False, Optional NoSendSMS As Boolean = False, Optional Fiscalize As Boolean = True) As Boolean
                Return Changed(Parent.API_Parent.AddCash(Parent._GUID, Summ, Comment, ZeroBalance, StartOn1st, NoSendSMS, Fiscalize))
            End Function

            ''' <summary>
            ''' Sets the balance to Summ.
            ''' </summary>
            Public Function SetCash(Summ As Single, Comment As String) As Boolean
                Return Changed(Parent.API_Parent.SetCash(Parent._GUID, Summ, Comment))
            End Function

            ''' <summary>
            ''' Days of service paid to the client (or their cost, with DaysToMoney).
            ''' </summary>
            Public Function AddDays(Days As Single, Comment As String, Optional DaysToMoney As Boolean = False, Optional ZeroBalance As Boolean = False, Optional StartOn1st As Boolean = False) As Boolean
                Return Changed(Parent.API_Parent.AddDays(Parent._GUID, Days, Comment, DaysToMoney, ZeroBalance, StartOn1st))
            End Function

            Public Property Tariff As Tariff
                Get
                    Parent.CheckRefresh()
                    Return _Tariff
                End Get
                Set(value As Tariff)
                    If Changed(Parent.API_Parent.SetTariff(Parent._GUID, value)) Then _Tariff = value
                End Set
            End Property

            Public ReadOnly Property NextTariff As Tariff
                Get
                    Parent.CheckRefresh()
                    Return _NextTariff
                End Get
            End Property

            Public ReadOnly Property NextTariffChangeDate As Date
                Get
                    Parent.CheckRefresh()
                    Return _NextTariffChangeDate
                End Get
            End Property

            ''' <summary>
            ''' The tariff the client moves to at ChangeDate (or at his pay date).
            ''' </summary>
            Public Function SetNextTariff(NextTariff As Tariff, ChangeDate As Date, Optional WithSubscriptionFee As Boolean = True, Optional NextTariffAtPayTime As Boolean = True) As Boolean
                Return Changed(Parent.API_Parent.SetNextTariff(Parent._GUID, NextTariff, ChangeDate, WithSubscriptionFee, NextTariffAtPayTime))
            End Function

            Public Property Group As Group
                Get
                    Parent.CheckRefresh()
                    Return _Group
                End Get
                Set(value As Group)
                    If Changed(Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.Group, value._GUID)) Then _Group = value
                End Set
            End Property

            Public Property PersonalCredit As Single
                Get
                    Parent.CheckRefresh()
                    Return _PersonalCredit
                End Get
                Set(value As Single)
                    If Changed(Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.PersonalCredit, value)) Then _PersonalCredit = value
                End Set
            End Property

            Public Property PersonalCreditAlgoritm As PersonalCreditAlgoritmType
                Get
                    Parent.CheckRefresh()
                    Return _PersonalCreditAlgoritm
                End Get
                Set(value As PersonalCreditAlgoritmType)
                    If Changed(Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.PersonalCreditAlgoritm, value)) Then _PersonalCreditAlgoritm = value
                End Set
            End Property

            Public Property PersonalFee As Single
                Get
                    Parent.CheckRefresh()
                    Return _PersonalFee
                End Get
                Set(value As Single)
                    If Changed(Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.PersonalFee, value)) Then _PersonalFee = value
                End Set
            End Property

            Public Property PersonalFeeAlgoritm As PersonalFeeAlgoritmType
                Get
                    Parent.CheckRefresh()
                    Return _PersonalFeeAlgoritm
                End Get
                Set(value As PersonalFeeAlgoritmType)
                    If Changed(Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.PersonalFeeAlgoritm, value)) Then _PersonalFeeAlgoritm = value
                End Set
            End Property

            Public Property MoneyAccount As MoneyAccountInfo
                Get
                    Parent.CheckRefresh()
                    Return _MoneyAccount
                End Get
                Set(value As MoneyAccountInfo)
                    If Changed(Parent.API_Parent.SetBillingData(Parent._GUID, BillingSetDataInfo.MoneyAccount, value.GUID)) Then _MoneyAccount = value
                End Set
            End Property

            Public Property LastFeeDate As Date
                Get
                    Parent.CheckRefresh()
                    Return _LastFeeDate
                End Get
                Set(value As Date)
                    If Changed(Parent.API_Parent.SetFeeDate(Parent._GUID, value)) Then _LastFeeDate = value
                End Set
            End Property

            Public Property StartDate As Date
                Get
                    Parent.CheckRefresh()
                    Return _StartDate
                End Get
                Set(value As Date)
                    If Changed(Parent.API_Parent.SetBillingDates(Parent._GUID, BillingDatesParams.StartDate, value)) Then _StartDate = value
                End Set
            End Property

            Public Property StopDate As Date
                Get
                    Parent.CheckRefresh()
                    Return _StopDate
                End Get
                Set(value As Date)
                    If Changed(Parent.API_Parent.SetBillingDates(Parent._GUID, BillingDatesParams.StopDate, value)) Then _StopDate = value
                End Set
            End Property

            Public ReadOnly Property CreationDate As Date
                Get
                    Parent.CheckRefresh()
                    Return _CreationDate
                End Get
            End Property

            Public ReadOnly Property LastCashAdd As Date
                Get
                    Parent.CheckRefresh()
                    Return _LastCashAdd
                End Get
            End Property

            Public ReadOnly Property SpentMoney As Single
                Get
                    Parent.CheckRefresh()
                    Return _SpentMoney
                End Get
            End Property

            Public ReadOnly Property ArchivedDate As Date
                Get
                    Parent.CheckRefresh()
                    Return _ArchivedDate
                End Get
            End Property

            Public ReadOnly Property RemovedDate As Date
                Get
                    Parent.CheckRefresh()
                    Return _RemovedDate
                End Get
            End Property

            Public ReadOnly Property DaysToStop As Integer
                Get
                    Parent.CheckRefresh()
                    Return _DaysToStop
                End Get
            End Property

            Public Function StartPromisedPayment(Optional PromisedPayment As Service = Nothing) As Boolean
                Return Changed(Parent.API_Parent.StartPromisedPayment(Parent._GUID, PromisedPayment))
            End Function

            Public Function MoveToArchive() As Boolean
                Return Changed(Parent.API_Parent.MoveToArchive(Parent._GUID))
            End Function

            Public Function ReturnFromArchive() As Boolean
                Return Changed(Parent.API_Parent.ReturnFromArchive(Parent._GUID))
            End Function

            Public Function ReturnFromBlockTariff() As Boolean
                Return Changed(Parent.API_Parent.ReturnFromBlockTariff(Parent._GUID))
            End Function
        End Class

        Partial Public Class AutorizeInfo

            Public Function ResetStaticMAC() As Boolean
                Return Parent.API_Parent.ResetStaticMAC(Parent._GUID)
            End Function

            Public Function ResetDynamicMAC() As Boolean
                Return Parent.API_Parent.ResetDynamicMAC(Parent._GUID)
            End Function

            Partial Public Class AccountsInfo

                ''' <summary>
                ''' One account of the client as the state record lists it: address, MAC,
                ''' comment, dates, traffic counters, login and password, its index, PPP address,
                ''' white address flag, caller ID and GUID.
                ''' </summary>
                Friend Sub New(IP_ As String, MAC_ As String, IP_INT_ As Integer, Comment_ As String, Parent_ As Client, CreationDate_ As Date, LastActiveTime_ As Date,
                               Traffic_ As Double, TrafficOut_ As Double, CurDayTraffic_ As Double, CurDayTrafficOut_ As Double, CurMonthTraffic_ As Double, CurMonthTrafficOut_ As Double,
                               Login_ As String, Password_ As String, Acc_Index_ As Integer, PPP_IP_ As String,
                               Optional IsWhiteIP_ As Boolean = False, Optional CallerID_ As String = "", Optional GUID_ As Long = 0)
                    _IP = IP_
                    _MAC = MAC_
                    _IP_INT = IP_INT_
                    _Comment = Comment_
                    Parent = Parent_
                    _CreationDate = CreationDate_
                    _LastActiveTime = LastActiveTime_
                    _Traffic = Traffic_
                    _TrafficOut = TrafficOut_
                    _CurDayTraffic = CurDayTraffic_
                    _CurDayTrafficOut = CurDayTrafficOut_
                    _CurMonthTraffic = CurMonthTraffic_
                    _CurMonthTrafficOut = CurMonthTrafficOut_
                    _Login = Login_
                    _LoginUP = If(Login_, "").ToUpper
                    _Password = Password_
                    _Acc_Index = Acc_Index_
                    _PPP_IP = PPP_IP_
                    _IsWhiteIP = IsWhiteIP_
                    _CallerID = CallerID_
                    _GUID = GUID_
                End Sub

                Public Property IP As String
                    Get
                        Parent.CheckRefresh()
                        Return _IP
                    End Get
                    Set(value As String)
                        If Parent.API_Parent.SetIP(Parent._GUID, value, _Acc_Index) Then _IP = value
                    End Set
                End Property

                Public Property MAC As String
                    Get
                        Parent.CheckRefresh()
                        Return _MAC
                    End Get
                    Set(value As String)
                        If Parent.API_Parent.SetMAC(Parent._GUID, value, _Acc_Index) Then _MAC = value
                    End Set
                End Property

                Public ReadOnly Property Login As String
                    Get
                        Parent.CheckRefresh()
                        Return _Login
                    End Get
                End Property

                Public Property Password As String
                    Get
                        Parent.CheckRefresh()
                        Return _Password
                    End Get
                    Set(value As String)
                        If Parent.API_Parent.SetPass(Parent._GUID, value, _Acc_Index) Then _Password = value
                    End Set
                End Property

                ''' <summary>
                ''' Has the server give the account a new address from its pool.
                ''' </summary>
                Public Function RenewIP() As Boolean
                    Return Not IsNothing(Parent.API_Parent.RenewIP(Parent._GUID, _Acc_Index))
                End Function

                Public ReadOnly Property Comment As String
                    Get
                        Parent.CheckRefresh()
                        Return _Comment
                    End Get
                End Property

                Public ReadOnly Property CreationDate As Date
                    Get
                        Parent.CheckRefresh()
                        Return _CreationDate
                    End Get
                End Property

                Public ReadOnly Property LastActiveTime As Date
                    Get
                        Parent.CheckRefresh()
                        Return _LastActiveTime
                    End Get
                End Property

                Public ReadOnly Property Traffic As Double
                    Get
                        Parent.CheckRefresh()
                        Return _Traffic
                    End Get
                End Property

                Public ReadOnly Property TrafficOut As Double
                    Get
                        Parent.CheckRefresh()
                        Return _TrafficOut
                    End Get
                End Property

                Public ReadOnly Property CurDayTraffic As Double
                    Get
                        Parent.CheckRefresh()
                        Return _CurDayTraffic
                    End Get
                End Property

                Public ReadOnly Property CurDayTrafficOut As Double
                    Get
                        Parent.CheckRefresh()
                        Return _CurDayTrafficOut
                    End Get
                End Property

                Public ReadOnly Property CurMonthTraffic As Double
                    Get
                        Parent.CheckRefresh()
                        Return _CurMonthTraffic
                    End Get
                End Property

                Public ReadOnly Property CurMonthTrafficOut As Double
                    Get
                        Parent.CheckRefresh()
                        Return _CurMonthTrafficOut
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
