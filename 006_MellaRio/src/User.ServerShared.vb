' Members of the client that the settings model shared with the server (linked from 003) and
' the console's reports name. The server's balance load, router records and speed changes write
' them there; the console holds them as the server's copy of the client describes them.
Partial Class User
    Partial Class BillingInfo
        ' The raw values behind the properties, set without the properties' work
        Friend Property _BlockedWithNoMoney As Boolean
            Get
                Return BlockedWithNoMoney
            End Get
            Set(value As Boolean)
                BlockedWithNoMoney = value
            End Set
        End Property
        Friend Property _Money As Decimal
            Get
                Return Money
            End Get
            Set(value As Decimal)
                Money = value
            End Set
        End Property

        ''' <summary>
        ''' Whether the client is online (held in its active state).
        ''' </summary>
        Friend Property Connected As Boolean
            Get
                Return Parent.ActiveState.Connected
            End Get
            Set(value As Boolean)
                Parent.ActiveState.Connected = value
            End Set
        End Property

        ' The balance, fee date and blocking read from the database when the billing starts
        Friend PrevMoney As Single
        Friend PlannedMoney2 As Single
        Friend FindedPlannedMoney2 As Boolean = False
        Friend PlannedPrevMoney2 As Single
        Friend FindedPlannedPrevMoney2 As Boolean
        Friend PlannedSetFeeDate As Date
        Friend PlannedSetFeeDateTariff As Long
        Friend FindedPlannedSetFeeDate As Boolean
        Friend PlannedBlockedWithNoMoney As Boolean
        Friend FindedPlannedBlockedWithNoMoney As Boolean
        Friend NoReadDBmoneyOnStartup As Boolean
        Friend NoRemoveFromArchive As Boolean

        ' The days of the last month with a negative and a positive balance
        Friend DaysInLastMonthWithNegativeBallance2 As New List(Of Date)
        Friend DaysInLastMonthWithPositiveBallance2 As New List(Of Date)
        Friend PrevDalayedFeeOnBlockedState As Boolean
        Friend Property NeedToUpdateRecomendations As Boolean
        Friend LastUpdateRecomendation As Date
        Friend LastSpeedChanged As Date
        Friend IPandPool As New List(Of IPandPoolInfo)

        ''' <summary>
        ''' Whether one of the client's services is an SMS service.
        ''' </summary>
        Friend ReadOnly Property UseSMS As Boolean
            Get
                Try
                    For i = CurServices.Count - 1 To 0 Step -1
                        Dim srv = CurServices(i).DstService
                        If Not IsNothing(srv) Then
                            If srv.ServiceType = CustomServiceInfo.ServiceTypeInfo.SMSservice Then Return True
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Whether the client's group or previous tariff links it to the connection, or one of its
        ''' services does. A connection with GUID 1000 or below is linked whenever there is a
        ''' previous tariff that is not archived.
        ''' </summary>
        Friend Function LinkedToTik4(Connection As Settings.Connection, Optional LookForArchive As Boolean = False) As Boolean
            Try
                If Not LookForArchive Then
                    If Tarif.Archive Then Return False
                End If
                For i As Integer = CurServices.Count - 1 To 0 Step -1
                    Dim sr As CustomServiceInfo = CurServices(i).DstService
                    If Not IsNothing(sr) Then
                        If sr.LinkedToTiks.IndexOf(Connection.GUID) > -1 Then Return True
                    End If
                Next
                If Group.LinkedTiks.Count > 0 Then Return Group.LinkedTiks.IndexOf(Connection.GUID) > -1
                If PrevTarif.GUID <> NullTarif.GUID And Not PrevTarif.Archive Then
                    If Connection.GUID > 1000 Then Return Connection.LinkedTarifs.IndexOf(PrevTarif.GUID) > -1
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function

        ''' <summary>
        ''' The actions of a scheduled payment under the names the reports use: a balance change
        ''' is the tariff's fee.
        ''' </summary>
        Friend Enum ScheduledPayingInfoActions As Integer
            ChangeBalance = ScheduledPayingServiceAction.ProcessFee
        End Enum

        Partial Class ScheduledPayingInfo
            ''' <summary>
            ''' PeriodType's values (ScheduledPayingPeriod) under the names the schedule uses.
            ''' </summary>
            Friend Enum PeriodTypes As Integer
                OneTime = ScheduledPayingPeriod.Once
                Everyday = ScheduledPayingPeriod.Dayly
                Everymonth = ScheduledPayingPeriod.Monthly
            End Enum
        End Class
    End Class

    Partial Class UserActiveStatus
        ''' <summary>
        ''' Sums what the client's services (Billing.CurServices) cost a period into
        ''' CurPaySizeServices: each service's PaySize times the client's multiplier; a service
        ''' blocked for lack of money counts only WithBlocked.
        ''' </summary>
        Friend Sub LoadServices3(Usr As User, WithBlocked As Boolean)
            Try
                Dim Summ As Single = 0
                For Each Handler As CurServiceInfo In Usr.Billing.CurServices.ToArray
                    If Handler.BlockedWithNoMoney And Not WithBlocked Then Continue For
                    Dim Svc As Settings.CustomServiceInfo = Handler.DstService
                    If Not IsNothing(Svc) Then Summ += Svc.PaySize * Handler.PayMultiplier
                Next
                CurPaySizeServices = Summ
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub

        ' The IDs of the client's speed limit and hotspot session on each router
        Friend SpdLimIndexAndID As New List(Of Core.IDsAndTiks)
        Friend HotSpotUserIndexAndID As New List(Of Core.IDsAndTiks4)

        Friend Function GetSPDLimID(ByVal TikName As Long) As String
            Try
                For ii As Integer = SpdLimIndexAndID.Count - 1 To 0 Step -1
                    If Not IsNothing(SpdLimIndexAndID(ii)) Then
                        If SpdLimIndexAndID(ii).TikName = TikName Then Return SpdLimIndexAndID(ii).ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function

        Friend Function GetHotSpotUserID(ByVal TikName As Long) As String
            Try
                For ii As Integer = HotSpotUserIndexAndID.Count - 1 To 0 Step -1
                    If Not IsNothing(HotSpotUserIndexAndID(ii)) Then
                        If HotSpotUserIndexAndID(ii).TikName = TikName Then Return HotSpotUserIndexAndID(ii).ID
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function
    End Class

    Partial Class TimeBillingInfo
        ''' <summary>
        ''' A plan given by the hour of the day (24 values each): every weekday gets the same hours,
        ''' and access is open at every hour.
        ''' </summary>
        Public Sub New(TopRx24h_ As Single(), TopTx24h_ As Single(), Priority24h_ As Single(), Comment24h_ As String(), TimeBillingData_ As String(), Useds_ As Boolean())
            TopRx24h = ByWeekDay(TopRx24h_)
            TopTx24h = ByWeekDay(TopTx24h_)
            Priority24h = ByWeekDay(Priority24h_)
            Comment24h = ByWeekDay(Comment24h_)
            TimeBillingData = TimeBillingData_
            Useds = ByWeekDay(Useds_)
            For d = 0 To 6
                For h = 0 To 23
                    Access(d, h) = True
                Next
            Next
        End Sub

        Private Shared Function ByWeekDay(Of T)(Hours As T()) As T(,)
            If IsNothing(Hours) Then Return Nothing
            Dim Res(6, Hours.Length - 1) As T
            For d = 0 To 6
                For h = 0 To Hours.Length - 1
                    Res(d, h) = Hours(h)
                Next
            Next
            Return Res
        End Function
    End Class
End Class
