Namespace ZentaLia
Partial Class Settings

    ''' <summary>
    ''' The removed clients: the one list the core keeps (Core.RemovedUsers).
    ''' </summary>
    Friend ReadOnly Property RemovedUsers As List(Of User)
        Get
            Return Core.RemovedUsers
        End Get
    End Property

    ''' <summary>
    ''' The filter of the activity window, kept between openings.
    ''' </summary>
    Friend ActivitySettings As New ActivitySettingsInfo

    Friend Class ActivitySettingsInfo
        Friend UseFilter As Boolean = False
        Friend FilterListNo As New List(Of String)
        Friend FilterListYes As New List(Of String)
        Friend Host As String = ""
        Friend IP As String = ""
        Friend Port As String = ""
        Friend Protocol As Integer = 0
        Friend Size As String = ""
        Friend SizeD As Boolean = True
        Friend UseNoFiters As Boolean = False
        Friend UseYesFiters As Boolean = False
    End Class

    ''' <summary>
    ''' Addresses the Sberbank payment requests may come from.
    ''' </summary>
    Friend SberAllowedIP As New List(Of String)

    ''' <summary>
    ''' The main database connection of the console; closed and dropped when the database settings
    ''' change.
    ''' </summary>
    Friend MainDB_SQLobj2 As SQL

    Friend ReadOnly Property LoginEqContract As Boolean
        Get
            Return GenLoginType = LoginTypeInfo.LoginEqContract Or GenLoginType = LoginTypeInfo.LoginEqContractAndPrefix
        End Get
    End Property

    Friend ReadOnly Property RandomLogin As Boolean
        Get
            Return GenLoginType = LoginTypeInfo.RandomLogin
        End Get
    End Property

    Friend ReadOnly Property LoginWithPrefix As Boolean
        Get
            Return GenLoginType = LoginTypeInfo.LoginEqContractAndPrefix
        End Get
    End Property

    ''' <summary>
    ''' The secret of the web cabinet's API (MikroBILL_Secret).
    ''' </summary>
    Friend ReadOnly Property EldaTor_Secret As String
        Get
            Return MikroBILL_Secret
        End Get
    End Property

    ''' <summary>
    ''' Column layouts of the tickets and payments lists: "id||width||displayIndex" triples.
    ''' </summary>
    Friend TicketColumnsParams As String = ""
    Friend MoneyColumnsParams As String = ""

    ''' <summary>
    ''' Text after the version number in the About and bug-report texts.
    ''' </summary>
    Friend Suffix As String = ""

    ''' <summary>
    ''' The flow tables of the database (FlowTables).
    ''' </summary>
    Friend ReadOnly Property FlowTableColumns As List(Of String)
        Get
            If IsNothing(FlowTables) Then FlowTables = New List(Of String)
            Return FlowTables
        End Get
    End Property

    Friend AutoResolveHostsInReport As Boolean = False

    Friend Property UseSber As Boolean
        Get
            Return UseSberbank
        End Get
        Set(value As Boolean)
            UseSberbank = value
        End Set
    End Property

    Partial Friend Class DenyListInfo
        ''' <summary>
        ''' Protocol numbers of a rule (Proto): 0 any, 6 TCP.
        ''' </summary>
        Enum ProtoAED
            None = 0
            TCP = 6
        End Enum
        ''' <summary>
        ''' The client lists a System target (AtAddr/ToAddr) names.
        ''' </summary>
        Enum SystemTarget
            System_Acive_Users = 0
            System_Inacive_Users = 1
            System_All_Users = 2
        End Enum
    End Class

    Partial Friend Class TarifInfo
        ''' <summary>
        ''' What a deny rule that does not allow does (DenyListInfo.OtherAction).
        ''' </summary>
        Enum DenyAction
            Drop = 0
            Reject_TCP_Reset = 1
            Reject_ICMP_Unreachable = 2
        End Enum

        Friend UseSMS As Boolean = True
        Friend UseEmail As Boolean = True

        ''' <summary>
        ''' The fee is taken at the tariff's own time (TarifFeeTime = SelectTime).
        ''' </summary>
        Friend Property UseTarifFeeTime As Boolean
            Get
                Return TarifFeeTime = TarifFeeTimeType.SelectTime
            End Get
            Set(value As Boolean)
                TarifFeeTime = If(value, TarifFeeTimeType.SelectTime, TarifFeeTimeType.ModeDefault)
            End Set
        End Property

        ''' <summary>
        ''' A shallow copy: lists are shared with the original.
        ''' </summary>
        Friend Function Clone() As Object
            Return MemberwiseClone()
        End Function
    End Class

    Partial Friend Class GroupInfo
        Friend UseSMS As Boolean = True
        Friend UseEmail As Boolean = True

        ''' <summary>
        ''' A shallow copy: lists are shared with the original.
        ''' </summary>
        Friend Function Clone() As Object
            Return MemberwiseClone()
        End Function
    End Class

    Partial Friend Class BillSettings
        ''' <summary>
        ''' The web cabinet is served ($UseWEB of its config).
        ''' </summary>
        Friend UseWEB As Boolean = True
    End Class

    Partial Friend Class MasterInfo
        ''' <summary>
        ''' The master's full name (FIO2).
        ''' </summary>
        Friend Property FIO As String
            Get
                Return FIO2
            End Get
            Set(value As String)
                FIO2 = value
            End Set
        End Property
    End Class

    Partial Friend Class TurboInfo
        ''' <summary>
        ''' The turbo is paid with the subscription fee, i.e. after use (PayTime = PostFee).
        ''' </summary>
        Friend Property PayWithSubscriptionFee As Boolean
            Get
                Return PayTime = PayTimeInfo.PostFee
            End Get
            Set(value As Boolean)
                PayTime = If(value, PayTimeInfo.PostFee, PayTimeInfo.PreFee)
            End Set
        End Property
    End Class

    Partial Friend Class DelayedFeeInfo
        Friend DelayedFeeOnlyNegative As Boolean = False
        Friend UseDaysCalculation As Boolean = False
    End Class

    Partial Class CustomServiceInfo
        ''' <summary>
        ''' The form the services editor builds with: PayAfterDay (every day, else monthly) and the
        ''' SMS and e-mail flags instead of OnetimePaymentType and ServiceType.
        ''' </summary>
        Sub New(Name_ As String, PaySize_ As Single, PayAfterDay_ As Boolean, GUID_ As Long, GetoutAfterPeriod_ As Integer, IsVisible_ As Boolean, StartCost_ As Single, UseTelnet_ As Boolean, TelnetConnection_ As Long, OnCommands_ As String, OffCommands_ As String, IsSMSService_ As Boolean, _UseScript As Boolean, _LinkedOnScriptGUID As Long, _LinkedOffScriptGUID As Long, _LinkedGUIDs As List(Of Long), IsEmailService_ As Boolean)
            Me.New(Name_, PaySize_, ServiceOneTimePaymentType.AfterNdays, GUID_, GetoutAfterPeriod_, IsVisible_, StartCost_, UseTelnet_, TelnetConnection_, OnCommands_, OffCommands_, If(IsSMSService_, ServiceTypeInfo.SMSservice, If(IsEmailService_, ServiceTypeInfo.EmailService, ServiceTypeInfo.Standart)), _UseScript, _LinkedOnScriptGUID, _LinkedOffScriptGUID, _LinkedGUIDs)
            PayAfterDay = PayAfterDay_
        End Sub

        ''' <summary>
        ''' Paid every day (PayAfterDay2 = Everyday); False sets the monthly payment.
        ''' </summary>
        Friend Property PayAfterDay As Boolean
            Get
                Return PayAfterDay2 = ServicePaymentType.Everyday
            End Get
            Set(value As Boolean)
                PayAfterDay2 = If(value, ServicePaymentType.Everyday, ServicePaymentType.Everymonth)
            End Set
        End Property

        ''' <summary>
        ''' The service ends after PaysLimit payments; False clears the limit.
        ''' </summary>
        Friend Property DisableAfterNpays As Boolean
            Get
                Return PaysLimit > 0
            End Get
            Set(value As Boolean)
                If Not value Then PaysLimit = 0
            End Set
        End Property

        ''' <summary>
        ''' Paid when it is switched on (PayTime = PreFee), else with the fee (PostFee).
        ''' </summary>
        Friend Property PayOnEnable As Boolean
            Get
                Return PayTime = PayTimeInfo.PreFee
            End Get
            Set(value As Boolean)
                PayTime = If(value, PayTimeInfo.PreFee, PayTimeInfo.PostFee)
            End Set
        End Property

        ''' <summary>
        ''' Paid once (IsOnetimeService); True sets the one-time schedule with one payment.
        ''' </summary>
        Friend Property OneTimeService As Boolean
            Get
                Return IsOnetimeService
            End Get
            Set(value As Boolean)
                If value Then
                    PayAfterDay2 = ServicePaymentType.OneTime
                    PaysLimit = 1
                ElseIf PayAfterDay2 = ServicePaymentType.OneTime Then
                    PayAfterDay2 = ServicePaymentType.Everymonth
                End If
            End Set
        End Property

        Friend ReadOnly Property IsSMSService As Boolean
            Get
                Return ServiceType = ServiceTypeInfo.SMSservice
            End Get
        End Property

        Friend ReadOnly Property IsEmailService As Boolean
            Get
                Return ServiceType = ServiceTypeInfo.EmailService
            End Get
        End Property

        ''' <summary>
        ''' The TV service type (ServiceType from Smotreshka on), 0 for other services.
        ''' </summary>
        Friend ReadOnly Property IsTVService As Integer
            Get
                Return If(ServiceType >= ServiceTypeInfo.Smotreshka, CInt(ServiceType), 0)
            End Get
        End Property
    End Class

    Partial Class Fields
        Friend Function Clone() As Fields
            Return DirectCast(MemberwiseClone(), Fields)
        End Function
    End Class

End Class
End Namespace
