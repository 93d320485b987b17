''' <summary>
''' Carries the state of one assigned service: the target service GUID, start and planned disable
''' dates, personal fee options, a tag, multipliers and a pay counter. DstService turns DstGUID into
''' a Settings.CustomServiceInfo on first read and caches the result. ResetServiceID drops that
''' cache so the next read looks the service up again, which is needed after DstGUID changes. The
''' constructor sets six fields, and the rest keep their declared defaults.
''' </summary>
Class CurServiceInfo
    Friend DstGUID As Long = 0
    Friend StartDate As DateTime = Now
    Friend PlanedDisableDate As DateTime = DateTime.MaxValue
    Friend MinusOnPrevPay As Boolean = False
    Friend PersonalFee As Decimal = 0
    Friend PersonalFeeAlgoritm As PersonalFeeAlgoritmType = PersonalFeeAlgoritmType.AsInService
    Friend PersonalFeePlaneDisable As Boolean
    ''' <summary>
    ''' Computed once at construction as one month after that day's date.
    ''' </summary>
    Friend PersonalFeeDisableTime As DateTime = Today.AddMonths(1)
    Friend PersonalFeeDisableAtTariffChanged As Boolean = False
    Friend BlockedWithNoMoney As Boolean = False
    Friend Tag As String = ""
    Friend StockMultiplier As Single = 0
    Friend PayMultiplier As Single = 1

    Friend Enum PersonalFeeAlgoritmType
        AsInService
        PercentOf
        Absolute
    End Enum

    ''' <summary>
    ''' Пользовательские услуги имеют приоритет над услугами по-умолчанию.
    ''' </summary>
    Private _DstService As Settings.CustomServiceInfo

    Friend ReadOnly Property DstService As Settings.CustomServiceInfo
        Get
            Try
                ' Only a non-Nothing result is cached, so a lookup that found nothing is repeated
                ' on every read.
                If Not IsNothing(_DstService) Then Return _DstService

                _DstService = FindIndexCore.FindServiceIndexFromGUID(DstGUID)

                Return _DstService
            Catch ex As Exception
                ' A failed lookup is logged and the getter falls through to return Nothing.
                ErrorToLog(ex, "", True, False)
            End Try

            Return Nothing
        End Get
    End Property

    Friend Sub ResetServiceID()
        Try
            _DstService = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


    Friend _LastFeeDate As DateTime = Now

    Friend Property LastFeeDate As DateTime
        Get
            Return _LastFeeDate
        End Get
        Set(ByVal value As DateTime)
            _LastFeeDate = value
        End Set
    End Property

    Friend PlanedState As String = ""

    Sub New(DstGUID_ As Long, LastFeeDate_ As DateTime, PlanedState_ As String,
            CurPays_ As Long, StartDate_ As DateTime, Tag_ As String)
        DstGUID = DstGUID_
        LastFeeDate = LastFeeDate_
        PlanedState = PlanedState_
        CurPays = CurPays_
        StartDate = StartDate_
        Tag = Tag_
    End Sub

    Friend SQL_users_services_Data As Object
    Friend CurPays As Long = 0
End Class
