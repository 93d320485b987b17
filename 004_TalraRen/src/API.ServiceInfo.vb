' Wraps billing-server records as client-side objects whose properties forward each change to the
' owning API object. A setter first sends its value through a Set… call on that API object, keyed
' by the owner's GUID, and changes the local field only when that call returns True. Each getter
' first calls a CheckRefresh routine, which asks the API object to reload the object once
' AutoUpdate is on and the last refresh is older than AutoUpdateInterval seconds. Client actions
' such as Remove, Delete, Restore, ResetTraffic and the message senders pass the client's _GUID to
' matching API methods and then adjust or refresh local state. Each wrapper holds a back-reference
' to the API object it was built with, and every call above goes through that reference.
Imports System.Windows.Forms
Imports System.Collections.ObjectModel

Partial Public Class API


    Partial Public Class Group

        Partial Public Class OptionsInfo
            ''' <summary>
            ''' Starts as an empty list, so code that walks the RADIUS attributes of a new options
            ''' object finds no entries rather than Nothing.
            ''' </summary>
            Friend _RADIUS_Attributes As New List(Of RADIUS_Attribute_Info)
            ''' <summary>
            ''' The string options below start as empty strings, so a field not passed to the
            ''' constructor reads as "" and not Nothing.
            ''' </summary>
            Private _ContractPrefix As String = ""
            Private _PPPprofile As String = ""
            Private _PPPprofileForStoped As String = ""
            Private _Information As String = ""
            Friend _DHCPserver As String = ""

            Friend _UserManagerCustomer As String = ""
            Friend _UserManagerProfile As String = ""
            ''' <summary>
            ''' Defaults to True, unlike the Boolean switches that are passed to the constructor.
            ''' </summary>
            Friend _UserManagerChangeUserState As Boolean = True

            ''' <summary>
            ''' Stores each argument in its matching field one for one and makes no server call, so
            ''' the object reflects exactly what the caller supplied, including Nothing for the pool
            ''' and interface arguments.
            ''' </summary>
            Friend Sub New(ByVal ContractPrefix_ As String, ByVal IPPool_ As IPPool, ByVal IPPoolForPPP_ As IPPool, ByVal PPPprofile_ As String,
                 ByVal PPPprofileForStoped_ As String,
                 ByVal LocalInterface_ As LANInterface,
                 ByVal BallancingInterface_ As LANInterface,
                 ByVal Information_ As String, ByVal RemoveBallanceAdressListWhenClientOffline_ As Boolean, ByVal GuaranteedSpeed_ As Single, ByVal UseGuaranteedSpeed_ As Boolean,
                 ByVal GuaranteedSpeedAlgoritm_ As GuaranteedSpeedAlgoritmType, ByVal UseTotalSpeed_ As Boolean,
                 ByVal TotalSpeed_ As Single, ByVal BlockWithoutMikroAgent_ As Boolean, ByVal WritePPPGateway_ As Boolean, ByVal UseInterfaceSpeedLimit_ As Boolean,
                 ByVal InputTrafficWithOutput_ As Boolean, ByVal DisablePortWhenClientBlocked_ As Boolean, ByVal AutomaticWEBauth_ As Boolean,
                 ByVal WriteClientsToACL_ As Boolean,
                 ByVal WriteDHCPclientID_ As Boolean, ByVal GetUsersFirstMAC_ As Boolean, ByVal DHCPserver_ As String,
                 ByVal SimpleQueueKind_ As SimpleQueueKindType,
                 ByVal SimpleQueueTotalQueueType_ As SimpleQueueKindType, ByVal Parent_ As Group)
                _ContractPrefix = ContractPrefix_
                _IPPool = IPPool_
                _IPPoolForPPP = IPPoolForPPP_
                _PPPprofile = PPPprofile_
                _PPPprofileForStoped = PPPprofileForStoped_
                _LocalInterface = LocalInterface_
                _BallancingInterface = BallancingInterface_
                _Information = Information_
                _RemoveBallanceAdressListWhenClientOffline = RemoveBallanceAdressListWhenClientOffline_
                _GuaranteedSpeed = GuaranteedSpeed_
                _UseGuaranteedSpeed = UseGuaranteedSpeed_
                _GuaranteedSpeedAlgoritm = GuaranteedSpeedAlgoritm_
                _UseTotalSpeed = UseTotalSpeed_
                ' The argument named TotalSpeed_ is stored in _TotalSpeedPercent, so the value
                ' supplied here is what the percent field holds.
                _TotalSpeedPercent = TotalSpeed_
                _BlockWithoutMikroAgent = BlockWithoutMikroAgent_
                _WritePPPGateway = WritePPPGateway_
                _UseInterfaceSpeedLimit = UseInterfaceSpeedLimit_
                _InputTrafficWithOutput = InputTrafficWithOutput_
                _DisablePortWhenClientBlocked = DisablePortWhenClientBlocked_
                _AutomaticWEBauth = AutomaticWEBauth_
                _WriteClientsToACL = WriteClientsToACL_
                _WriteDHCPclientID = WriteDHCPclientID_
                _GetUsersFirstMAC = GetUsersFirstMAC_
                _DHCPserver = DHCPserver_
                _SimpleQueueKind = SimpleQueueKind_
                _SimpleQueueTotalQueueType = SimpleQueueTotalQueueType_
                _Parent = Parent_
            End Sub

        End Class

    End Class

    ''' <summary>
    ''' Local wrapper for one server-side service, identified by _GUID, with its name read and
    ''' written through the owning API object.
    ''' </summary>
    Public Class Service
        ''' <summary>
        ''' Default kind for a service; the constructor always overwrites it with the ServiceType_
        ''' argument.
        ''' </summary>
        Private _ServiceType As ServiceTypeInfo = ServiceTypeInfo.Standard
        ''' <summary>
        ''' Untyped holder whose contents the code here never sets; it is exposed as is through
        ''' ServiceObject.
        ''' </summary>
        Friend _ServiceObject As Object = Nothing
        ''' <summary>
        ''' Starts at construction time, so the first auto-refresh cannot occur until
        ''' AutoUpdateInterval seconds after the object is created.
        ''' </summary>
        Friend LastRefresh As Date = Now
        Friend _GUID As Int64 = 0
        Private _Name As String = ""
        ''' <summary>
        ''' Upper-case copy of the name taken in the constructor, for comparisons that must ignore
        ''' letter case; the Name setter does not change it.
        ''' </summary>
        Friend _NameUP As String = ""
        Friend Parent_API As API

        Public ReadOnly Property ServiceType() As ServiceTypeInfo
            Get
                Return _ServiceType
            End Get
        End Property

        Public ReadOnly Property ServiceObject() As Object
            Get
                Return _ServiceObject
            End Get
        End Property

        ''' <summary>
        ''' Forces a reload through RefreshMe whether or not AutoUpdate is on, unlike the getters,
        ''' which reload only on a timer.
        ''' </summary>
        Public Sub Update()
            Parent_API.RefreshMe(Me, False)
        End Sub

        ''' <summary>
        ''' Returns whatever RemoveSVC reports; this object keeps its fields either way.
        ''' </summary>
        Public Function Remove() As Boolean
            Return Parent_API.RemoveSVC(Me)
        End Function

        ''' <summary>
        ''' Reloads when the elapsed time exceeds AutoUpdateInterval; for example with an interval
        ''' of 60 and LastRefresh 75 seconds ago, 75 &gt; 60 so RefreshMe runs, while at 40 seconds
        ''' nothing happens.
        ''' </summary>
        Private Sub CheckRefresh()
            If Parent_API.AutoUpdate Then
                ' If the system clock moved backwards, LastRefresh lies in the future and the
                ' elapsed time would be negative; resetting it to Date.MinValue makes the next
                ' check treat the data as stale.
                If LastRefresh > Now Then LastRefresh = Date.MinValue
                If (Now - LastRefresh).TotalSeconds > Parent_API.AutoUpdateInterval Then
                    Parent_API.RefreshMe(Me, False)
                End If
            End If
        End Sub

        Public ReadOnly Property GUID() As Long
            Get
                Return _GUID
            End Get
        End Property

        ''' <summary>
        ''' Getter may trigger a reload before returning the cached name.
        ''' </summary>
        Public Property Name As String
            Get
                CheckRefresh()
                Return _Name
            End Get
            Set(value As String)
                ' The server is asked to change the name first; on False the local name stays as
                ' it was and no error is raised.
                Dim Ret As Boolean = Parent_API.SetServiceData(Me, ServiceParamsInfo.Name, value)
                If Ret Then
                    ' Any reload happens before the new name is stored, so the value just sent is
                    ' what the getter returns afterwards.
                    CheckRefresh()
                    _Name = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Takes the upper-case copy of Name_ here, so Name_ must not be Nothing or ToUpper throws.
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Int64, ByVal Name_ As String, ByVal ServiceType_ As ServiceTypeInfo, ByVal Parent_API_ As API)
            _GUID = GUID_
            _Name = Name_
            _NameUP = Name_.ToUpper()
            _ServiceType = ServiceType_
            Parent_API = Parent_API_
        End Sub

        Public Class ServiceInfo

        End Class
        Public Class PromisedPaymentInfo

        End Class
        Public Class ReservingInfo

        End Class
        Public Class TempoparyAccessInfo

        End Class

        ''' <summary>
        ''' Settings of an informing service attached to one Service; every setter addresses the
        ''' server by ParentService._GUID and an InformingSetDataInfo selector.
        ''' </summary>
        Public Class InformingServiceInfo
            ''' <summary>
            ''' Back-reference used for CheckRefresh and for every SetInformingServiceData call; the
            ''' constructor must receive a non-null API.
            ''' </summary>
            Friend API_Parent As API
            Friend ParentService As Service
            ''' <summary>
            ''' Tracked separately from the parent Service's LastRefresh, so this object reloads on
            ''' its own timer.
            ''' </summary>
            Friend LastRefresh As Date = Now


            Friend _Enabled As Boolean = False               '1
            Friend _Comment As String = ""               '2
            Friend _StartCost As Single = 0.0           '3
            Friend _PaymentType As InformingPaymentType = InformingPaymentType.PrePayment '4 0- Предоплатная 1- После отключения
            Friend _SubscriptionFee As Single = 0.0     '5 - абонентская плата
            Friend _TarifficationPeriod As TarifficationPeriodType = TarifficationPeriodType.Everymonth          '6 - период тарификации уа-ка
            Friend _TarifficationMonthPeriod As TarifficationMonthPeriodType = TarifficationMonthPeriodType.FromDateToDate  '7 Период с даты по дату или интервал фиксированного числа
            ''' <summary>
            ''' Has no initialiser, so it reads as 0 until set or reloaded.
            ''' </summary>
            Friend _FeePeriod As Single     '8 Период в днях с даты по дату или Период в месяцах
            Friend _ServiceFeeDay As Integer = 1     '9 Период в днях фиксированного числа
            Friend _PayIfStoped As Boolean = False                '10
            Friend _PartialFee As Boolean = True      '11 
            Friend _AfterStopServiceRecalculateBalance As Boolean = False


            ''' <summary>
            ''' Only links the object to its API and service; the setting fields keep their declared
            ''' defaults until a refresh fills them.
            ''' </summary>
            Public Sub New(ByVal Parent_API_ As API, ByVal ParentService_ As Service)
                API_Parent = Parent_API_
                ParentService = ParentService_
            End Sub

            ''' <summary>
            ''' Same timing rule as Service.CheckRefresh, but passes this object to RefreshMe, so
            ''' only the informing settings are reloaded.
            ''' </summary>
            Private Sub CheckRefresh()
                If API_Parent.AutoUpdate Then
                    If LastRefresh > Now Then LastRefresh = Date.MinValue
                    If (Now - LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then
                        API_Parent.RefreshMe(Me, False)
                    End If
                End If
            End Sub

            Public Property Enabled As Boolean
                Get
                    CheckRefresh()
                    Return _Enabled
                End Get
                Set(value As Boolean)
                    ' Server change comes first; a False result leaves _Enabled untouched and the
                    ' caller learns of the failure only by reading the property back.
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.Enabled, value)
                    If Ret Then
                        CheckRefresh()
                        _Enabled = value
                    End If
                End Set
            End Property

            Public Property Comment As String
                Get
                    CheckRefresh()
                    Return _Comment
                End Get
                Set(value As String)
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.Comment, value)
                    If Ret Then
                        CheckRefresh()
                        _Comment = value
                    End If
                End Set
            End Property

            Public Property StartCost As Single
                Get
                    CheckRefresh()
                    Return _StartCost
                End Get
                Set(value As Single)
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.StartCost, value)
                    If Ret Then
                        CheckRefresh()
                        _StartCost = value
                    End If
                End Set
            End Property

            Public Property PaymentType As InformingPaymentType
                Get
                    CheckRefresh()
                    Return _PaymentType
                End Get
                Set(value As InformingPaymentType)
                    ' Guard runs before the server call, so an exception here means nothing was
                    ' sent.
                    If value < 0 And value > 1 Then Throw New Exception("Bad value!")
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.PaymentType, value)
                    If Ret Then
                        CheckRefresh()
                        _PaymentType = value
                    End If
                End Set
            End Property

            Public Property SubscriptionFee As Single
                Get
                    CheckRefresh()
                    Return _SubscriptionFee
                End Get
                Set(value As Single)
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.SubscriptionFee, value)
                    If Ret Then
                        CheckRefresh()
                        _SubscriptionFee = value
                    End If
                End Set
            End Property

            Public Property TarifficationPeriod As TarifficationPeriodType
                Get
                    CheckRefresh()
                    Return _TarifficationPeriod
                End Get
                Set(value As TarifficationPeriodType)
                    If value < 0 And value > 4 Then Throw New Exception("Bad value!")
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.TarifficationPeriod, value)
                    If Ret Then
                        CheckRefresh()
                        _TarifficationPeriod = value
                    End If
                End Set
            End Property

            Public Property TarifficationMonthPeriod As TarifficationMonthPeriodType
                Get
                    CheckRefresh()
                    Return _TarifficationMonthPeriod
                End Get
                Set(value As TarifficationMonthPeriodType)
                    ' Only 0 and 1 are accepted here; any other value throws before the server is
                    ' contacted.
                    If value < 0 Or value > 1 Then Throw New Exception("Bad value!")
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.TarifficationMonthPeriod, value)
                    If Ret Then
                        CheckRefresh()
                        _TarifficationMonthPeriod = value
                    End If
                End Set
            End Property

            Public Property FeePeriod As Single
                Get
                    CheckRefresh()
                    Return _FeePeriod
                End Get
                Set(value As Single)
                    ' The local property FeePeriod is sent under the PeriodLen selector.
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.PeriodLen, value)
                    If Ret Then
                        CheckRefresh()
                        _FeePeriod = value
                    End If
                End Set
            End Property

            Public Property ServiceFeeDay As Integer
                Get
                    CheckRefresh()
                    Return _ServiceFeeDay
                End Get
                Set(value As Integer)
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.ServiceFeeDay, value)
                    If Ret Then
                        CheckRefresh()
                        _ServiceFeeDay = value
                    End If
                End Set
            End Property

            Public Property PayIfStoped As Boolean
                Get
                    CheckRefresh()
                    Return _PayIfStoped
                End Get
                Set(value As Boolean)
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.PayIfStoped, value)
                    If Ret Then
                        CheckRefresh()
                        _PayIfStoped = value
                    End If
                End Set
            End Property

            Public Property PartialFee As Boolean
                Get
                    CheckRefresh()
                    Return _PartialFee
                End Get
                Set(value As Boolean)
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.PartialFee, value)
                    If Ret Then
                        CheckRefresh()
                        _PartialFee = value
                    End If
                End Set
            End Property

            Public Property AfterStopServiceRecalculateBalance As Boolean
                Get
                    CheckRefresh()
                    Return _AfterStopServiceRecalculateBalance
                End Get
                Set(value As Boolean)
                    Dim Ret As Boolean = API_Parent.SetInformingServiceData(ParentService._GUID, InformingSetDataInfo.AfterStopServiceRecalculateBalance, value)
                    If Ret Then
                        CheckRefresh()
                        _AfterStopServiceRecalculateBalance = value
                    End If
                End Set
            End Property

        End Class
        ''' <summary>
        ''' Turbo settings of one Service, built like InformingServiceInfo: setters go through
        ''' SetTurboData keyed by ParentService._GUID and store the value only on success.
        ''' </summary>
        Public Class TurboInfo
            Friend API_Parent As API
            Friend ParentService As Service
            ''' <summary>
            ''' Own refresh timestamp, independent of the parent Service and the informing settings.
            ''' </summary>
            Friend LastRefresh As Date = Now

            Friend _Enabled As Boolean = False                '1
            Friend _TurboLen As Integer = 0            '2
            Friend _BurstInput As Single = 0.0              '3
            Friend _BurstOutput As Single = 0.0              '4
            ''' <summary>
            ''' No initialiser, so it holds the enum's zero value until set or reloaded.
            ''' </summary>
            Friend _BurstType As TurboBurstTypeInfo             '5
            Friend _TurboPause As Integer = 0            '6
            Friend _TurboCost As Single = 0.0               '7
            Friend _PaymentType As TurboPaymentType = TurboPaymentType.PrePayment '8 0- Предоплатная 1- После окончания
            Friend _UseScripts As Boolean = False                '9
            ''' <summary>
            ''' Object references here are sent to the server by GUID; the local field keeps the
            ''' object itself.
            ''' </summary>
            Friend _OnScript As Script              '10
            Friend _OffScript As Script              '11
            Friend _UseTelnets As Boolean = False                '12
            Friend _TelnetOnCommands As String = ""       '13
            Friend _TelnetOffCommands As String = ""       '14
            Friend _TelnetConnection As TelnetConnection     '15


            ''' <summary>
            ''' Only links the object to its API and service; all settings keep their declared
            ''' defaults until refreshed or set.
            ''' </summary>
            Public Sub New(ByVal Parent_API_ As API, ByVal ParentService_ As Service)
                API_Parent = Parent_API_
                ParentService = ParentService_
            End Sub

            ''' <summary>
            ''' Reloads only this object through RefreshMe once the data is older than
            ''' AutoUpdateInterval seconds, and treats a future LastRefresh as stale.
            ''' </summary>
            Private Sub CheckRefresh()
                If API_Parent.AutoUpdate Then
                    If LastRefresh > Now Then LastRefresh = Date.MinValue
                    If (Now - LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then
                        API_Parent.RefreshMe(Me, False)
                    End If
                End If
            End Sub

            Public Property Enabled As Boolean
                Get
                    CheckRefresh()
                    Return _Enabled
                End Get
                Set(value As Boolean)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.Enabled, value)
                    If Ret Then
                        CheckRefresh()
                        _Enabled = value
                    End If
                End Set
            End Property

            Public Property TurboLen As Integer
                Get
                    CheckRefresh()
                    Return _TurboLen
                End Get
                Set(value As Integer)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.TurboLen, value)
                    If Ret Then
                        CheckRefresh()
                        _TurboLen = value
                    End If
                End Set
            End Property

            Public Property BurstInput As Single
                Get
                    CheckRefresh()
                    Return _BurstInput
                End Get
                Set(value As Single)
                    ' BurstInput maps to the BurstRx selector, and BurstOutput below to BurstTx.
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.BurstRx, value)
                    If Ret Then
                        CheckRefresh()
                        _BurstInput = value
                    End If
                End Set
            End Property

            Public Property BurstOutput As Single
                Get
                    CheckRefresh()
                    Return _BurstOutput
                End Get
                Set(value As Single)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.BurstTx, value)
                    If Ret Then
                        CheckRefresh()
                        _BurstOutput = value
                    End If
                End Set
            End Property

            Public Property BurstType As TurboBurstTypeInfo
                Get
                    CheckRefresh()
                    Return _BurstType
                End Get
                Set(value As TurboBurstTypeInfo)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.BurstType, value)
                    If Ret Then
                        CheckRefresh()
                        _BurstType = value
                    End If
                End Set
            End Property

            Public Property TurboPause As Integer
                Get
                    CheckRefresh()
                    Return _TurboPause
                End Get
                Set(value As Integer)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.TurboPause, value)
                    If Ret Then
                        CheckRefresh()
                        _TurboPause = value
                    End If
                End Set
            End Property

            Public Property TurboCost As Single
                Get
                    CheckRefresh()
                    Return _TurboCost
                End Get
                Set(value As Single)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.TurboCost, value)
                    If Ret Then
                        CheckRefresh()
                        _TurboCost = value
                    End If
                End Set
            End Property

            Public Property PaymentType As TurboPaymentType
                Get
                    CheckRefresh()
                    Return _PaymentType
                End Get
                Set(value As TurboPaymentType)
                    If value < 0 And value > 1 Then Throw New Exception("Bad value!")
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.PaymentType, value)
                    If Ret Then
                        CheckRefresh()
                        _PaymentType = value
                    End If
                End Set
            End Property

            Public Property UseScripts As Boolean
                Get
                    CheckRefresh()
                    Return _UseScripts
                End Get
                Set(value As Boolean)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.UseScripts, value)
                    If Ret Then
                        CheckRefresh()
                        _UseScripts = value
                    End If
                End Set
            End Property

            Public Property OnScript As Script
                Get
                    CheckRefresh()
                    Return _OnScript
                End Get
                Set(value As Script)
                    ' Nothing is sent as GUID 0L, so clearing the script on the server is done by
                    ' assigning Nothing; otherwise the script's _GUID is sent.
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.OnScript, If(IsNothing(value), 0L, value._GUID))
                    If Ret Then
                        CheckRefresh()
                        _OnScript = value
                    End If
                End Set
            End Property

            Public Property OffScript As Script
                Get
                    CheckRefresh()
                    Return _OffScript
                End Get
                Set(value As Script)
                    ' Same Nothing-to-0L mapping as OnScript, under the OffScript selector.
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.OffScript, If(IsNothing(value), 0L, value._GUID))
                    If Ret Then
                        CheckRefresh()
                        _OffScript = value
                    End If
                End Set
            End Property

            Public Property UseTelnets As Boolean
                Get
                    CheckRefresh()
                    Return _UseTelnets
                End Get
                Set(value As Boolean)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.UseTelnets, value)
                    If Ret Then
                        CheckRefresh()
                        _UseTelnets = value
                    End If
                End Set
            End Property

            Public Property TelnetOnCommands As String
                Get
                    CheckRefresh()
                    Return _TelnetOnCommands
                End Get
                Set(value As String)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.TelnetOnCommands, value)
                    If Ret Then
                        CheckRefresh()
                        _TelnetOnCommands = value
                    End If
                End Set
            End Property

            Public Property TelnetOffCommands As String
                Get
                    CheckRefresh()
                    Return _TelnetOffCommands
                End Get
                Set(value As String)
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.TelnetOffCommands, value)
                    If Ret Then
                        CheckRefresh()
                        _TelnetOffCommands = value
                    End If
                End Set
            End Property

            Public Property TelnetConnection As TelnetConnection
                Get
                    CheckRefresh()
                    Return _TelnetConnection
                End Get
                Set(value As TelnetConnection)
                    ' A missing connection is sent as 0L, otherwise the connection's _GUID
                    ' identifies it to the server.
                    Dim Ret As Boolean = API_Parent.SetTurboData(ParentService._GUID, TurboSetDataInfo.TelnetConnection, If(IsNothing(value), 0L, value._GUID))
                    If Ret Then
                        CheckRefresh()
                        _TelnetConnection = value
                    End If
                End Set
            End Property
        End Class
    End Class
    Partial Public Class Client

        ''' <summary>
        ''' Backing store for the custom UpdateEvent; the same handler may be added more than once
        ''' and is then invoked once per entry.
        ''' </summary>
        Friend _handlers As New List(Of EventHandler)
        ''' <summary>
        ''' Public sub-objects holding this client's data; Dispose sets all four to Nothing, after
        ''' which any access through them throws.
        ''' </summary>
        Public Authorize As AutorizeInfo
        Public Status As StatusInfo
        Public Billing As BillingInfo
        Public PersonalData As PersonalDataInfo
        Private Parent As API

        ''' <summary>
        ''' Server identity of the client, passed to every API call below; Dispose resets it to 0.
        ''' </summary>
        Friend _GUID As Int64 = 0
        Friend _GUID2 As Int64 = 0
        Friend API_Parent As API

        ''' <summary>
        ''' Reloads the whole client once its data is older than AutoUpdateInterval seconds; called
        ''' by this class and by the nested AutorizeInfo and AccountsInfo objects through their
        ''' Parent.
        ''' </summary>
        Private Sub CheckRefresh()
            If API_Parent.AutoUpdate Then
                ' A LastRefresh later than Now, as after a clock change, is reset to Date.MinValue
                ' so the data counts as stale.
                If LastRefresh > Now Then LastRefresh = Date.MinValue
                If (Now - LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then
                    API_Parent.RefreshMe(Me, False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Starts at construction time, so no automatic reload happens in the first
        ''' AutoUpdateInterval seconds.
        ''' </summary>
        Friend LastRefresh As Date = Now

        Public Custom Event UpdateEvent As EventHandler
            AddHandler(ByVal value As EventHandler)
                _handlers.Add(value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                ' List.Remove drops only the first matching entry, so a handler added twice needs
                ' two removals.
                If _handlers.Contains(value) Then _handlers.Remove(value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                ' Each handler runs inside its own Try, so an exception from one is swallowed and
                ' the remaining handlers still run.
                For Each Handler As EventHandler In _handlers
                    Try
                        Handler.Invoke(sender, e)
                    Catch ex As Exception
                    End Try
                Next
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Raises UpdateEvent with this client as sender; the extra Try keeps any failure from
        ''' reaching the caller.
        ''' </summary>
        Friend Sub MakeEvent()
            Try
                RaiseEvent UpdateEvent(Me, New EventArgs())
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Breaks the references from this client to its data; _Accounts is cleared through
        ''' Authorize before Authorize itself is dropped, because afterwards it can no longer be
        ''' reached.
        ''' </summary>
        Friend Sub Dispose()
            Authorize._Accounts = Nothing
            Authorize = Nothing
            Billing = Nothing
            PersonalData = Nothing
            Status = Nothing
            _GUID = 0
            _GUID2 = 0
            ' Date.MinValue marks the data as stale, so with AutoUpdate on the next CheckRefresh
            ' on this object calls RefreshMe.
            LastRefresh = Date.MinValue
        End Sub

        Public ReadOnly Property GUID() As Long
            Get
                Return _GUID
            End Get
        End Property

        Public ReadOnly Property GUID2() As Long
            Get
                Return _GUID2
            End Get
        End Property

        ''' <summary>
        ''' Only stores the GUID and API link; Authorize, Status, Billing and PersonalData stay
        ''' Nothing until assigned.
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Int64, ByVal Parent_API_ As API)
            _GUID = GUID_
            API_Parent = Parent_API_
        End Sub

        ''' <summary>
        ''' The function name doubles as the result variable; the local counters are zeroed only
        ''' when the server reports the reset succeeded.
        ''' </summary>
        Public Function ResetTraffic() As Boolean
            ResetTraffic = API_Parent.ResetClientTraffic(_GUID, TalraRen.API.ResetTrafficPeriod.All)
            If ResetTraffic Then
                ' Reads Authorize.Accounts on every pass, and each read goes through CheckRefresh,
                ' so Authorize must be set and a refresh may run inside the loop.
                For I As Integer = Authorize.Accounts.Count - 1 To 0 Step -1
                    Authorize.Accounts(I)._CurDayTraffic = 0
                    Authorize.Accounts(I)._CurDayTrafficOut = 0
                    Authorize.Accounts(I)._Traffic = 0
                    Authorize.Accounts(I)._TrafficOut = 0

                    Authorize.Accounts(I)._CurMonthTraffic = 0
                    Authorize.Accounts(I)._CurMonthTrafficOut = 0
                Next
                ' With AutoUpdate on, the zeroed counters are immediately replaced by a fresh load
                ' from the server.
                If API_Parent.AutoUpdate Then API_Parent.RefreshMe(Me, False)
            End If
        End Function

        Public Function Remove() As Boolean
            ' Dispose runs only when RemoveClient reports success, so a failed server call leaves
            ' the object intact.
            Remove = API_Parent.RemoveClient(_GUID)
            If Remove Then Me.Dispose() 'Удаляем ссылки       
        End Function

        ''' <summary>
        ''' Unlike Restore, a successful delete refreshes with True as RefreshMe's second argument;
        ''' both refresh only when AutoUpdate is on.
        ''' </summary>
        Public Function Delete() As Boolean
            Delete = API_Parent.DeleteClient(_GUID)
            If Delete And API_Parent.AutoUpdate Then API_Parent.RefreshMe(Me, True)
        End Function

        Public Function Restore() As Boolean
            Restore = API_Parent.RestoreClient(_GUID)
            If Restore And API_Parent.AutoUpdate Then API_Parent.RefreshMe(Me, False)
        End Function


        ''' <summary>
        ''' An omitted SendTime arrives as Date's default value and is passed on unchanged to
        ''' SendSMS2 together with the other options.
        ''' </summary>
        Public Function SendSMS(ByVal SMS_Text As String, Optional ByVal SendTime As Date = Nothing, Optional ByVal IgnoreQuietTime As Boolean = False, Optional ByVal Translit As Boolean = False) As SMSscheduler
            Return API_Parent.SendSMS2(_GUID, SMS_Text, SendTime, IgnoreQuietTime, Translit)
        End Function

        Public Function SendEmail(ByVal Email_Text As String, Optional ByVal Theme As String = "") As Boolean
            Return API_Parent.SendEmail2(_GUID, Email_Text, Theme)
        End Function

        ''' <summary>
        ''' Sends the text as a RichTextBox so the API method receives its formatting as well as its
        ''' content.
        ''' </summary>
        Public Function SendMessageToMikroAgent(ByVal RichText As RichTextBox) As Boolean
            Return API_Parent.SendMessageToMikroAgent(_GUID, RichText)
        End Function

        ''' <summary>
        ''' Plain text is wrapped in a new RichTextBox so both overloads use the same API method.
        ''' </summary>
        Public Function SendMessageToMikroAgent(ByVal Text As String) As Boolean
            Return API_Parent.SendMessageToMikroAgent(_GUID, New RichTextBox() With {.Text = Text})
        End Function


        ''' <summary>
        ''' Reloads the client on demand, ignoring AutoUpdate and the refresh interval.
        ''' </summary>
        Public Sub Update()
            API_Parent.RefreshMe(Me, False)
        End Sub

        Partial Public Class AutorizeInfo
            ''' <summary>
            ''' Replaced by the constructor's list when one is given; Accounts exposes it read-only,
            ''' so callers change it only through AddAccount and RemoveAccount.
            ''' </summary>
            Friend _Accounts As New List(Of AccountsInfo)
            ''' <summary>
            ''' Each read may trigger a client reload first, then returns a read-only view of the
            ''' live list.
            ''' </summary>
            Public ReadOnly Property Accounts() As ReadOnlyCollection(Of AccountsInfo)
                Get
                    Parent.CheckRefresh()
                    Return _Accounts.AsReadOnly
                End Get
            End Property

            ''' <summary>
            ''' All parts are optional and default to empty strings; the local list changes only if
            ''' the server accepted the new account.
            ''' </summary>
            Public Function AddAccount(Optional ByVal IP As String = "", Optional ByVal MAC As String = "",
                                   Optional ByVal Login As String = "",
                                   Optional ByVal Password As String = "", Optional ByVal Comment As String = "") As Boolean
                Dim AddAcc As Boolean = Parent.API_Parent.AddAccount(Parent._GUID, IP, MAC, Login, Password, Comment)
                If AddAcc Then
                    ' The local entry gets zeroed traffic, the current time and the given details;
                    ' Accounts.Count is read before Add runs, so with 2 accounts it is 2.
                    _Accounts.Add(New AccountsInfo(IP, MAC, 0, Comment, Parent, Now, Nothing,
                                           0, 0, 0, 0, 0, 0, Login, Password, Accounts.Count, ""))
                    ' With AutoUpdate on, the locally added entry is replaced by a reload of the
                    ' whole client.
                    If Parent.API_Parent.AutoUpdate Then Parent.API_Parent.RefreshMe(Parent)
                End If
                Return AddAcc
            End Function

            ''' <summary>
            ''' The server removes the account by its _Acc_Index, and the local entry with the same
            ''' index is removed only after it reports success.
            ''' </summary>
            Friend Function RemoveAccount(ByVal Account As AccountsInfo) As Boolean
                Dim Result As Boolean = Parent.API_Parent.RemoveAccount(Parent._GUID, Account._Acc_Index)
                If Result Then
                    SyncLock _Accounts
                        ' Walks from the end and stops at the first entry whose index matches, so
                        ' at most one entry is removed.
                        For I As Integer = _Accounts.Count - 1 To 0 Step -1
                            If _Accounts.Item(I)._Acc_Index = Account._Acc_Index Then
                                _Accounts.RemoveAt(I)
                                Exit For
                            End If
                        Next
                        ' When the last account is removed, a blank account with index 0 takes its
                        ' place, so after a successful removal the list is never empty.
                        If _Accounts.Count = 0 Then
                            _Accounts.Add(New AccountsInfo("", "", 0, "", Parent, Now, Nothing,
                                           0, 0, 0, 0, 0, 0, "", "", 0, ""))
                        End If
                        ' The reload runs while the lock on _Accounts is held.
                        If Parent.API_Parent.AutoUpdate Then Parent.API_Parent.RefreshMe(Parent)
                    End SyncLock
                End If
                Return Result
            End Function

            Private Parent As Client
            Private _Authorization As AuthorizationType

            Private _Name As String = ""

            ''' <summary>
            ''' Getter may reload the client before returning the cached authorization type.
            ''' </summary>
            Public Property Authorization() As AuthorizationType
                Get
                    Parent.CheckRefresh()
                    Return _Authorization
                End Get
                Set(ByVal value As AuthorizationType)
                    ' Server change comes first; on success the value is stored through
                    ' Parent.Authorize, after any reload CheckRefresh triggers.
                    Dim Ret As Boolean = Parent.API_Parent.SetAuthorization(Parent._GUID, value)
                    If Ret Then
                        Parent.CheckRefresh()
                        Parent.Authorize._Authorization = value
                    End If
                End Set
            End Property
            ' Имя клиента
            Public Property Name As String
                Get
                    Parent.CheckRefresh()
                    Return _Name
                End Get
                Set(value As String)
                    ' The name is changed on the server first; the local copy changes only on
                    ' success and after any pending reload.
                    Dim Ret As Boolean = Parent.API_Parent.SetName(Parent._GUID, value)
                    If Ret Then
                        Parent.CheckRefresh()
                        _Name = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' A Nothing list keeps the empty default, so _Accounts is never Nothing after
            ''' construction.
            ''' </summary>
            Friend Sub New(ByVal IP_MAC_ As List(Of AccountsInfo), ByVal Authorization_ As AuthorizationType, ByVal Parent_ As Client, ByVal Name_ As String)
                If Not IsNothing(IP_MAC_) Then _Accounts = IP_MAC_
                _Authorization = Authorization_
                Parent = Parent_
                _Name = Name_
            End Sub


            Partial Public Class AccountsInfo

                Private _CreationDate As DateTime 'Дата создания аккаунта
                Private _Comment As String 'Комментарий созданный клиентом
                Private _LastActiveTime As Date 'Крайнее время обновления
                'Статистика
                Friend _Traffic As Double
                Friend _TrafficOut As Double
                Friend _CurDayTraffic As Double
                Friend _CurDayTrafficOut As Double
                Friend _CurMonthTraffic As Double
                Friend _CurMonthTrafficOut As Double
                ''' <summary>
                ''' Text IP addresses and MACs sit beside integer forms in the fields below.
                ''' </summary>
                Private Property _PPP_IP As String
                Private PPP_IP_INT As Integer
                Private _IP As String
                Private _MAC As String
                Private MAC_INT As Long
                Private _IP_INT As Integer
                Friend _LoginUP As String 'проверка есть ли уже такой логин
                Friend _Login As String 'Логин
                Friend _Password As String 'Пароль
                Private _GUID As Long
                Private _IsWhiteIP As Boolean

                Private _CallerID As String
                ''' <summary>
                ''' Position of this account as known to the server; RemoveAccount and CheckPing
                ''' identify the account by it.
                ''' </summary>
                Friend _Acc_Index As Integer
                Private Parent As Client

                ''' <summary>
                ''' May reload the client first, then asks the API to ping this account by client
                ''' GUID and _Acc_Index, passing PingText on by reference.
                ''' </summary>
                Public Function CheckPing(Optional ByRef PingText As String = "") As Boolean
                    Parent.CheckRefresh()
                    Return Parent.API_Parent.CheckPing(Parent._GUID, _Acc_Index, PingText)
                End Function

            End Class


        End Class

    End Class
End Class
