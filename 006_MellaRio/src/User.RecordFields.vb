' The client's fields as the server's record holds them (its reader CreateUserFromString and its
' writer GetUSRString, linked from 003), and the constructors in the shapes that reader calls.
' The console keeps what the server sends and sends it back; it runs no billing on them.
Partial Class User
    ''' <summary>
    ''' Set by the record's reader once every part is built.
    ''' </summary>
    Friend FullCreated As Boolean = False
    Friend Property Ind() As Integer = 0

    ''' <summary>
    ''' The parts are built by the field initialisers; NoInitClasses drops them again for a reader
    ''' that builds each part from a record.
    ''' </summary>
    Friend Sub New(Optional NoInitClasses As Boolean = False)
        If NoInitClasses Then
            Autorize = Nothing
            Billing = Nothing
            MonthTrafLimits = Nothing
            DayTrafLimits = Nothing
            PersonalInfo = Nothing
            ActiveState = Nothing
        End If
    End Sub

    Partial Class PersonalInfo2
        ''' <summary>
        ''' The record's names for the messenger fields (ICQ = Telegram, Skype = WhatsApp) and
        ''' for the surname and patronymic.
        ''' </summary>
        Friend Property ICQ As String
            Get
                Return Telegram
            End Get
            Set(value As String)
                Telegram = value
            End Set
        End Property
        Friend Property Skype As String
            Get
                Return WhatsApp
            End Get
            Set(value As String)
                WhatsApp = value
            End Set
        End Property
        Friend Property SecondName As String
            Get
                Return Surname
            End Get
            Set(value As String)
                Surname = value
            End Set
        End Property
        Friend Property ThirdName As String
            Get
                Return MiddleName
            End Get
            Set(value As String)
                MiddleName = value
            End Set
        End Property

        ''' <summary>
        ''' The record's shape: the full name (unused, the parts are given apart), ICQ and Skype
        ''' (the messengers) and the passport line; with UpdateAdress False the address stays
        ''' empty.
        ''' </summary>
        Public Sub New(FIO_ As String, Address_ As String, BornIn_ As String, Comments_ As String, ICQ_ As String, Mail_ As String, Contract_ As String, Passport_ As String, HomeTel_ As String, MobileTel_ As String, BornDate_ As Date, Principal_ As String, Bank_ As String, RS_ As String, KS_ As String, INN_ As String, KPP_ As String, BIK_ As String, OGRN_ As String, Comments2_ As String, Comments3_ As String, Parent_ As User, Address2_ As String, Skype_ As String, Comments4_ As String, Inform_ As String, Inform2_ As String, _Company As String, Name_ As String, SecondName_ As String, ThirdName_ As String, _PassportVidan As String, _PassportDate As Date, _PassportCode As String, _PassportSeria As String, _PassportNumber As String, _LS As String, _LegalAddress As String, _MailingAddress As String, _BillingAddress As String, _ContactPerson As String, _VAT As Single, _UseBaseVAT As Boolean, UpdateAdress As Boolean)
            Me.New(If(UpdateAdress, Address_, ""), BornIn_, Comments_, ICQ_, Mail_, Contract_, HomeTel_, MobileTel_, BornDate_, Principal_, Bank_, RS_, KS_, INN_, KPP_, BIK_, OGRN_, Comments2_, Comments3_, Parent_, Address2_, Skype_, Comments4_, Inform_, Inform2_, _Company, Name_, SecondName_, ThirdName_, _PassportVidan, _PassportDate, _PassportCode, _PassportSeria, _PassportNumber, _LS, _LegalAddress, _MailingAddress, _BillingAddress, _ContactPerson, _VAT, _UseBaseVAT)
            Passport = Passport_
        End Sub
    End Class

    Partial Class BillingInfo
        Friend AdrCoords As String = ""
        Friend AfterBlockMonthPaymentNeeded As Boolean
        Friend AgentLastConnectionTime As Date
        Friend ConnectedAfterStart As Boolean
        Friend DalnevelUploaded As Boolean
        Friend DaysInLastMonthWithCurTariff As New List(Of Date)
        Friend DaysInLastMonthWithNetActivity As New List(Of Date)
        Friend EarlyActivatedServices As New List(Of Long)
        Friend FriendlyAccessPrevPeriod As Integer
        Friend HotSpotIP As String = ""
        Friend LastActiveTime2 As Date
        Friend LastCheckReturnFromBlockTariff As Date
        Friend LastDisconnected As Date
        Friend LastFeeSize As Single
        Friend LastFeeSize2 As Single
        Friend LastFriendlyAccess As Long
        Friend LastPersonalFeeChanged As Date
        Friend LastPortPayDate As Date
        Friend MoneyBeforeSetAccount As Single
        Friend OmegaTVplaylistURL As String = ""
        Friend OmegaTVStatusON As Boolean
        Friend PaysCountInCurTariff As Integer
        Friend PaysCountInCurTariff2 As Integer
        Friend PersonalCreditChangedDate As Date
        Friend PersonalFeeDayOfMonthChangeDate As Date
        Friend PrevChangeTarifDate As Date
        Friend PrevLanFromBallance As String = ""
        Friend PrevProcessedDate As Date
        Friend ProstoPlaylist As New List(Of ProstoPlaylistInfo)
        Friend ProstoUsers As New List(Of ProstoUserInfo)
        Friend ReLoginPAPhotspot As Boolean
        Friend ReservStartsPerYear As New List(Of Date)
        Friend ServicesWithPersonalFee As New List(Of ServicesPersonalFee)
        Friend SetCreditCashierGUID As Long
        Friend SMSFirstSend_ByDays As Boolean
        Friend SMSFirstSend_ByMoney As Boolean
        Friend SMSSecondSend_ByDays As Boolean
        Friend SMSSecondSend_ByMoney As Boolean
        Friend StartedDate2 As Date
        Friend StopedByDates As Boolean
        Friend StopedDate2 As Date
        Friend SyncMacAndIP As Boolean
        Friend SyncMacAndIP_Adr As Integer
        Friend TelegramGoodUser As Boolean
        Friend TelegramUserID As Long
        Friend TV24hStatusON As Boolean

        ''' <summary>
        ''' The first and second low-balance messages were sent (by days or by money).
        ''' </summary>
        Friend Property SMSFirstSend As Boolean
            Get
                Return SMSFirstSend_ByDays Or SMSFirstSend_ByMoney
            End Get
            Set(value As Boolean)
                SMSFirstSend_ByDays = value
                SMSFirstSend_ByMoney = value
            End Set
        End Property
        Friend Property SMSSecondSend As Boolean
            Get
                Return SMSSecondSend_ByDays Or SMSSecondSend_ByMoney
            End Get
            Set(value As Boolean)
                SMSSecondSend_ByDays = value
                SMSSecondSend_ByMoney = value
            End Set
        End Property

        ''' <summary>
        ''' The record's names for the online flag (held in the active state), the speeds last set
        ''' and the ProstoTV password.
        ''' </summary>
        Friend Property Connected_ As Boolean
            Get
                Return Connected
            End Get
            Set(value As Boolean)
                Connected = value
            End Set
        End Property
        Friend Property _SetRx As Long
            Get
                Return SetRx
            End Get
            Set(value As Long)
                SetRx = value
            End Set
        End Property
        Friend Property _SetTx As Long
            Get
                Return SetTx
            End Get
            Set(value As Long)
                SetTx = value
            End Set
        End Property
        Friend Property ProstoTV_UserPassword As String
            Get
                Return ProstoTV_Password
            End Get
            Set(value As String)
                ProstoTV_Password = value
            End Set
        End Property

        ''' <summary>
        ''' The record's shape: the traffic before the start (unused) and the balance as Single.
        ''' </summary>
        Public Sub New(FeeDate_ As Date, PrevConnectionEstablishedAt_ As Date, ConnectionEstablishedAt_ As Date,
                       PrevTraffic_ As Decimal, Money_ As Single, StatusON_ As Boolean,
                       TopRx_ As Long, TopTx_ As Long, Priority_ As Integer, UseTimeBilling_ As Boolean,
                       BurstProz_ As Integer, BurstTime_ As Integer, LastCashAdd_ As Date, CreationDate_ As Date, Parent_ As User)
            Me.New(FeeDate_, PrevConnectionEstablishedAt_, ConnectionEstablishedAt_, CDec(Money_), StatusON_, TopRx_, TopTx_, Priority_, UseTimeBilling_, BurstProz_, BurstTime_, LastCashAdd_, CreationDate_, Parent_)
        End Sub

        ''' <summary>
        ''' A service's own fee for this client, kept apart from the service.
        ''' </summary>
        Friend Class ServicesPersonalFee
            Friend DstGUID As Long = 0
            Friend PersonalFee As Single = 0
            Friend PersonalFeeAlgoritm As CurServiceInfo.PersonalFeeAlgoritmType = CurServiceInfo.PersonalFeeAlgoritmType.AsInService
            Friend PersonalFeePlaneDisable As Boolean
            Friend PersonalFeeDisableTime As Date
            Public Sub New(DstGUID_ As Long, PersonalFee_ As Single, PersonalFeeAlgoritm_ As CurServiceInfo.PersonalFeeAlgoritmType, PersonalFeePlaneDisable_ As Boolean, PersonalFeeDisableTime_ As Date)
                DstGUID = DstGUID_
                PersonalFee = PersonalFee_
                PersonalFeeAlgoritm = PersonalFeeAlgoritm_
                PersonalFeePlaneDisable = PersonalFeePlaneDisable_
                PersonalFeeDisableTime = PersonalFeeDisableTime_
            End Sub
        End Class

        Friend Class ProstoPlaylistInfo
            Friend ID As String = ""
            Friend URL As String = ""
            Public Sub New(ID_ As String, URL_ As String)
                ID = ID_
                URL = URL_
            End Sub
        End Class

        Friend Class ProstoUserInfo
            Friend ID As String = ""
            Friend Login As String = ""
            Friend Password As String = ""
            Public Sub New(ID_ As String, Login_ As String, Password_ As String)
                ID = ID_
                Login = Login_
                Password = Password_
            End Sub
        End Class

        ''' <summary>
        ''' The interfaces the client is balanced to, one per router. The server's record keeps
        ''' one interface name: a name read from it becomes an entry of no router, and the list
        ''' is written back as its first interface.
        ''' </summary>
        Friend Class LansAndTiksList
            Inherits List(Of LansAndTiks)
            Public Shared Widening Operator CType(Lan As String) As LansAndTiksList
                Dim L As New LansAndTiksList
                If Not String.IsNullOrEmpty(Lan) Then L.Add(New LansAndTiks(-1, Lan))
                Return L
            End Operator
            Public Overrides Function ToString() As String
                Return If(Count > 0, Item(0).DstInterface, "")
            End Function
        End Class

        Partial Class ScheduledPayingInfo
            ''' <summary>
            ''' The record's shape of a system payment: the previous GUID and the manual-disable
            ''' flag are not kept.
            ''' </summary>
            Public Sub New(_PayDate As Date, _PaySize As Single, _Parent As User, _GUID As Integer, _SystemPayInitializer As ScheduledPayingServiceInitializer, _DstGUID As Long, _PrevGUID As Long, _SystemPayAction As ScheduledPayingServiceAction, _Part As Boolean, _Changed As Boolean, _ThisIsPersonalFee As Boolean, _Locked As Boolean, Optional _FromManualDisable As Boolean = False)
                Me.New(_PayDate, CDec(_PaySize), _Parent, _GUID, 0, _SystemPayInitializer, _DstGUID, _SystemPayAction, _Part, _Changed, _ThisIsPersonalFee, _Locked)
            End Sub
        End Class
    End Class

    Partial Class UserActiveStatus
        Friend MyGUID As String = ""
        Friend SingleMACimport As Boolean = False
        Friend _LastActivityFromTikGUID As Long = 0

        ''' <summary>
        ''' The record's shape: offline, with the given speeds.
        ''' </summary>
        Public Sub New(CurRx_ As Long, CurTx_ As Long, Parent_ As User)
            Me.New(False, CurRx_, CurTx_, Parent_)
        End Sub
    End Class
End Class
