' Wraps a tariff's day-limit blocking flag, change-tariff conditions, general options and linked
' services, plus money accounts and groups, as objects whose properties read cached fields and
' write through to the owning API object. Getters first call the owner's CheckRefresh, which asks
' API.RefreshMe for a reload when auto-update is on and the object is older than
' AutoUpdateInterval. Setters call an API Set method with the owner's GUID, a class selector and a
' field key, and only when it returns True re-check freshness and store the new value locally.
' References to other entities such as pools, interfaces, services and scripts are sent as their
' GUID, and Nothing is sent as 0. Each nested info object holds its parent Tariff or Group, which
' supplies the GUID, the API instance and the refresh check.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Windows.Forms
Imports Ionic.Zip
Imports realization_new

Partial Public Class API


    Partial Public Class Tariff
        Partial Public Class BillingInfo
            Partial Public Class DayLimitsInfo

                ''' <summary>
                ''' The getter checks freshness through Parent before returning the cached flag. The
                ''' setter saves through SetTrafficLimitInfoForTariff, passing the Tariff object
                ''' itself rather than its GUID, with the day-limits selector. A False result leaves
                ''' the cached flag unchanged.
                ''' </summary>
                Public Property BlockOnZero() As Boolean
                    Get
                        Parent.CheckRefresh()
                        Return _BlockOnZero
                    End Get
                    Set(ByVal value As Boolean)
                        Dim OK As Boolean = Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.BlockOnZero, value)
                        If OK Then
                            ' The refresh check runs before the assignment, so the cached field
                            ' ends up holding the value just sent even if the check triggered a
                            ' reload. Every setter in this file uses this order.
                            Parent.CheckRefresh()
                            _BlockOnZero = value
                        End If
                    End Set
                End Property

                ''' <summary>
                ''' Friend, like the step speeds below, so code elsewhere in the assembly can set it
                ''' directly without a server call.
                ''' </summary>
                Friend _MaxDayTraffic As Decimal

                Friend _StepInputSpeed, _StepOutputSpeed As Long

                ''' <summary>
                ''' The initializers here and on _MinPriority (0 and 8) only hold until the
                ''' constructor runs, because the constructor assigns every field.
                ''' </summary>
                Private _StepPriority As Single = 0

                Private _MinInputLimit, _MinOutputLimit As Long

                Private _MinPriority As Single = 8
                Private _BlockOnZero As Boolean = False

                ''' <summary>
                ''' The owning tariff supplies the refresh check and, through API_Parent, the API
                ''' used to save.
                ''' </summary>
                Private Parent As Tariff

                ''' <summary>
                ''' Copies the given values with no validation and no server call. Being Friend, it
                ''' can only be called from this assembly.
                ''' </summary>
                Friend Sub New(ByVal MaxDayTraffic_ As Decimal, ByVal Parent_ As Tariff, ByVal StepIntputSpeed_ As Long, ByVal StepOutputSpeed_ As Long, ByVal StepPriority_ As Single, _
                               ByVal MinInputLimit_ As Long, ByVal MinOutputLimit_ As Long, ByVal MinPriority_ As Single, ByVal BlockOnZero_ As Boolean)
                    _MaxDayTraffic = MaxDayTraffic_
                    Parent = Parent_
                    _StepInputSpeed = StepIntputSpeed_
                    _StepOutputSpeed = StepOutputSpeed_
                    _StepPriority = StepPriority_
                    _MinInputLimit = MinInputLimit_
                    _MinOutputLimit = MinOutputLimit_
                    _MinPriority = MinPriority_
                    _BlockOnZero = BlockOnZero_
                End Sub
            End Class
        End Class

        ''' <summary>
        ''' Holds the conditions for moving a client off this tariff. Every setter saves through
        ''' SetTariffData with the parent's GUID and the ChangeTariffConditions selector, and the
        ''' setters differ only in the field key.
        ''' </summary>
        Public Class ChangeTariffConditionsInfo

            Private _ChangeTariffCost As Single
            Private _ClientCanLeaveTariffThrough As Integer
            Private _ClientCanLeaveTariffWithEndOfPayperiod As Boolean
            Private _ResetTrafficAfterSetTariff As Boolean
            Private _RefreshIPAfterSetTariff As Boolean
            ''' <summary>
            ''' The two lists are kept parallel, holding GUIDs and Tariff objects in the same order.
            ''' Only the TariffsToChange setter fills and clears them, and it always does both
            ''' together.
            ''' </summary>
            Friend _TariffsToChangeArr As New List(Of Long)
            Friend _TariffsToChange As New List(Of Tariff)
            Friend _Parent As Tariff

            Public Property ChangeTariffCost() As Single
                Get
                    _Parent.CheckRefresh()
                    Return _ChangeTariffCost
                End Get
                Set(ByVal value As Single)
                    ' The cost goes out as a Single. On False the cached cost keeps its old value.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.ChangeTariffConditions, TariffConditionsSetDataInfo.ChangeTarifCost, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _ChangeTariffCost = value
                    End If
                End Set
            End Property


            Public Property ClientCanLeaveTariffThrough() As Integer
                Get
                    _Parent.CheckRefresh()
                    Return _ClientCanLeaveTariffThrough
                End Get
                Set(ByVal value As Integer)
                    ' Saved under the GetoutPeriod key. The integer is passed as is, with no range
                    ' check here.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.ChangeTariffConditions, TariffConditionsSetDataInfo.GetoutPeriod, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _ClientCanLeaveTariffThrough = value
                    End If
                End Set
            End Property


            Public Property ClientCanLeaveTariffWithEndOfPayperiod() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _ClientCanLeaveTariffWithEndOfPayperiod
                End Get
                Set(ByVal value As Boolean)
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.ChangeTariffConditions, TariffConditionsSetDataInfo.GetoutAfterPeriod, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _ClientCanLeaveTariffWithEndOfPayperiod = value
                    End If
                End Set
            End Property


            Public Property ResetTrafficAfterSetTariff() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _ResetTrafficAfterSetTariff
                End Get
                Set(ByVal value As Boolean)
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.ChangeTariffConditions, TariffConditionsSetDataInfo.ResetTrafficAfterSetTarif, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _ResetTrafficAfterSetTariff = value
                    End If
                End Set
            End Property


            Public Property RefreshIPAfterSetTariff() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _RefreshIPAfterSetTariff
                End Get
                Set(ByVal value As Boolean)
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.ChangeTariffConditions, TariffConditionsSetDataInfo.RefreshIP, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _RefreshIPAfterSetTariff = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' The getter returns a read-only view of the internal list, so callers cannot add
            ''' tariffs except through the setter. The view still reflects later changes made to the
            ''' list.
            ''' </summary>
            Public Property TariffsToChange() As ReadOnlyCollection(Of Tariff)
                Get
                    _Parent.CheckRefresh()
                    Return _TariffsToChange.AsReadOnly
                End Get
                Set(ByVal value As ReadOnlyCollection(Of Tariff))

                    ' Both lists are emptied before the new set is built, so old and new entries
                    ' never mix. The value must not be Nothing, because For Each over Nothing
                    ' throws, and by then the lists are already cleared.
                    _TariffsToChangeArr.Clear()
                    _TariffsToChange.Clear()

                    Dim TariffsToChangeArr_Value As New StringBuilder
                    For Each TariffItem As Tariff In value
                        ' The tariff itself is skipped. Example: with parent GUID 5 and a value
                        ' holding tariffs 3, 5 and 7, the lists end as 3 and 7, and only those two
                        ' GUIDs are appended to the string.
                        If TariffItem._GUID = _Parent._GUID Then Continue For
                        _TariffsToChangeArr.Add(TariffItem._GUID)
                        _TariffsToChange.Add(TariffItem)
                        ' Core.AddArgsToString appends each GUID to the builder. The server
                        ' receives this joined string, not the lists.
                        Core.AddArgsToString(TariffsToChangeArr_Value, TariffItem._GUID)
                    Next

                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.ChangeTariffConditions, TariffConditionsSetDataInfo.TariffsToChange, TariffsToChangeArr_Value.ToString)
                    If OK Then
                        _Parent.CheckRefresh()
                    Else
                        ' When the API refuses the save, both lists are emptied, so the object no
                        ' longer shows the previous selection either.
                        _TariffsToChangeArr.Clear()
                        _TariffsToChange.Clear()
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Stores the scalar conditions and the parent. The two tariff lists start empty and
            ''' are filled elsewhere through their Friend access.
            ''' </summary>
            Friend Sub New(ByVal ChangeTariffCost_ As Single, ByVal ClientCanLeaveTariffThrough_ As Integer, ByVal ClientCanLeaveTariffWithEndOfPayperiod_ As Boolean, ByVal ResetTrafficAfterSetTariff_ As Boolean, ByVal RefreshIPAfterSetTariff_ As Boolean, ByVal Parent_ As Tariff)
                _ChangeTariffCost = ChangeTariffCost_
                _ClientCanLeaveTariffThrough = ClientCanLeaveTariffThrough_
                _ClientCanLeaveTariffWithEndOfPayperiod = ClientCanLeaveTariffWithEndOfPayperiod_
                _ResetTrafficAfterSetTariff = ResetTrafficAfterSetTariff_
                _RefreshIPAfterSetTariff = RefreshIPAfterSetTariff_
                _Parent = Parent_
            End Sub
        End Class

        ''' <summary>
        ''' Holds general tariff options. Setters follow the same save-then-cache order with the
        ''' Options selector, and _Parent is declared near the end of the class.
        ''' </summary>
        Public Class OptionsInfo
            Friend _RADIUS_Attributes As New List(Of RADIUS_Attribute_Info)

            ''' <summary>
            ''' Unlike the other properties, this getter does not call CheckRefresh. It returns a
            ''' read-only view of the list.
            ''' </summary>
            ReadOnly Property RADIUS_Attributes() As ReadOnlyCollection(Of RADIUS_Attribute_Info)
                Get
                    Return _RADIUS_Attributes.AsReadOnly
                End Get
            End Property

            ''' <summary>
            ''' Asks the API to add an attribute with a fresh ID to the parent tariff. Only on
            ''' success does it append a matching RADIUS_Attribute_Info locally, and it returns the
            ''' API's result.
            ''' </summary>
            Function AddRADIUSattr(ByVal Name As String, ByVal Value As String) As Boolean
                ' A random seven-character string of digits is converted to Integer, so the ID
                ' lies between 0 and 9,999,999. Leading zeros vanish in the conversion: "0041230"
                ' becomes 41230.
                Dim IDStr As Integer = Core.GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                Dim LastAction As Boolean = _Parent.API_Parent.AddRADIUSattr(_Parent, IDStr, Name, Value)
                If LastAction Then
                    _RADIUS_Attributes.Add(New RADIUS_Attribute_Info(IDStr, Name, Value, _Parent.API_Parent, _Parent))
                    ' With AutoUpdate on, the whole parent tariff is reloaded at once instead of
                    ' waiting for the refresh interval.
                    If _Parent.API_Parent.AutoUpdate Then _Parent.API_Parent.RefreshMe(_Parent, False)
                End If
                Return LastAction
            End Function

            Private _TariffDescription As String = ""
            ''' <summary>
            ''' Получить тарифный план/описание тарифного плана
            ''' </summary>
            Property TariffDescription() As String
                Get
                    _Parent.CheckRefresh()
                    Return _TariffDescription
                End Get
                Set(ByVal value As String)
                    ' The description is sent as given. Only a True result updates the cache.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.TariffDescr, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _TariffDescription = value
                    End If
                End Set
            End Property

            Private _ContractPrefix As String = ""
            Property ContractPrefix() As String
                Get
                    _Parent.CheckRefresh()
                    Return _ContractPrefix
                End Get
                Set(ByVal value As String)
                    ' Saved under the ContractPreffix key.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.ContractPreffix, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _ContractPrefix = value
                    End If
                End Set
            End Property

            Private _MakeStaticMACOnly As Boolean
            Property MakeStaticMACOnly() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _MakeStaticMACOnly
                End Get
                Set(ByVal value As Boolean)
                    ' Saved under the MakeStaticMACOnly key.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.MakeStaticMACOnly, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _MakeStaticMACOnly = value
                    End If
                End Set
            End Property


            Private _WritePPPGateway As Boolean
            Property WritePPPGateway() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _WritePPPGateway
                End Get
                Set(ByVal value As Boolean)
                    ' The flag goes out under the key NoWriteGetway and is stored in
                    ' _WritePPPGateway unchanged. The constructor likewise copies its
                    ' NoWritePPPGateway_ argument without inversion, so one Boolean meaning is
                    ' used in both directions.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.NoWriteGetway, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _WritePPPGateway = value
                    End If
                End Set
            End Property


            Private _IPPool As IPPool
            Property IPPool() As IPPool
                Get
                    _Parent.CheckRefresh()
                    Return _IPPool
                End Get
                Set(ByVal value As IPPool)
                    ' An unset pool is sent as GUID 0, and the cache then holds Nothing, which
                    ' matches what was sent.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.LinkedPool, If(IsNothing(value), 0, value._GUID))
                    If OK Then
                        _Parent.CheckRefresh()
                        _IPPool = value
                    End If
                End Set
            End Property

            Private _IPPoolForPPP As IPPool
            Property IPPoolForPPP() As IPPool
                Get
                    _Parent.CheckRefresh()
                    Return _IPPoolForPPP
                End Get
                Set(ByVal value As IPPool)
                    ' The second pool is saved under LinkedPool2 and follows the same Nothing-to-0
                    ' rule.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.LinkedPool2, If(IsNothing(value), 0, value._GUID))
                    If OK Then
                        _Parent.CheckRefresh()
                        _IPPoolForPPP = value
                    End If
                End Set
            End Property

            Private _PPPprofile As String = ""
            Property PPPprofile() As String
                Get
                    _Parent.CheckRefresh()
                    Return _PPPprofile
                End Get
                Set(ByVal value As String)
                    ' Nothing becomes "" before sending, so both the server and the cache get an
                    ' empty string, never Nothing.
                    If IsNothing(value) Then value = ""
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.PPPprofile, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _PPPprofile = value
                    End If
                End Set
            End Property

            Private _PPPprofileForStoped As String = ""
            Property PPPprofileForStoped() As String
                Get
                    _Parent.CheckRefresh()
                    Return _PPPprofileForStoped
                End Get
                Set(ByVal value As String)
                    If IsNothing(value) Then value = ""
                    ' Saved under the PPPprofile2 key, with the same empty-string normalisation as
                    ' PPPprofile.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.PPPprofile2, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _PPPprofileForStoped = value
                    End If
                End Set
            End Property

            Private _LocalInterface As LANInterface
            Property LocalInterface() As LANInterface
                Get
                    _Parent.CheckRefresh()
                    Return _LocalInterface
                End Get
                Set(ByVal value As LANInterface)
                    ' Interfaces are sent by GUID, with Nothing sent as 0.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.LocalInterface, If(IsNothing(value), 0, value._GUID))
                    If OK Then
                        _Parent.CheckRefresh()
                        _LocalInterface = value
                    End If
                End Set
            End Property


            Private _BallancingInterface As LANInterface
            Property BallancingInterface() As LANInterface
                Get
                    _Parent.CheckRefresh()
                    Return _BallancingInterface
                End Get
                Set(ByVal value As LANInterface)
                    ' Saved under the OutInterface key, with the same Nothing-to-0 rule.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.OutInterface, If(IsNothing(value), 0, value._GUID))
                    If OK Then
                        _Parent.CheckRefresh()
                        _BallancingInterface = value
                    End If
                End Set
            End Property


            Private _Information As String = ""

            ''' <summary>
            ''' Информация по умолчанию по новым клиентам (из обратно-совместимости с API клиентов)
            ''' </summary>
            Public Property Information() As String
                Get
                    _Parent.CheckRefresh()
                    Return _Information
                End Get
                Set(value As String)
                    ' Unlike the PPP profile setters, Nothing is not replaced here. The If
                    ' expression yields value in both branches, so Nothing reaches the API and the
                    ' cache as Nothing.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Options, TariffOptionsSetDataInfo.Information, If(IsNothing(value) = True, Nothing, value))
                    If OK Then
                        _Parent.CheckRefresh()
                        _Information = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' The owning tariff supplies the GUID, the API and the refresh check for every
            ''' property above.
            ''' </summary>
            Friend _Parent As Tariff

            ''' <summary>
            ''' Copies each argument into its field. No API call is made.
            ''' </summary>
            Friend Sub New(ByVal TariffDescription_ As String, ByVal ContractPrefix_ As String, ByVal MakeStaticMACOnly_ As Boolean, ByVal NoWritePPPGateway_ As Boolean, ByVal IPPool_ As IPPool, ByVal IPPoolForPPP_ As IPPool, ByVal PPPprofile_ As String, ByVal PPPprofileForStoped_ As String, ByVal LocalInterface_ As LANInterface, ByVal BallancingInterface_ As LANInterface, ByVal Parent_ As Tariff, ByVal Information_ As String)

                _TariffDescription = TariffDescription_

                _ContractPrefix = ContractPrefix_

                _MakeStaticMACOnly = MakeStaticMACOnly_
                _WritePPPGateway = NoWritePPPGateway_
                _IPPool = IPPool_
                _IPPoolForPPP = IPPoolForPPP_
                _PPPprofile = PPPprofile_
                _PPPprofileForStoped = PPPprofileForStoped_
                _LocalInterface = LocalInterface_
                _BallancingInterface = BallancingInterface_
                _Parent = Parent_
                _Information = Information_
            End Sub
        End Class

        ''' <summary>
        ''' Records which add-on services this tariff enables and which Service object each one
        ''' links to. Every setter saves with the Services selector.
        ''' </summary>
        Public Class LinkedServicesInfo
            Private _ReservingEnabled As Boolean
            Property ReservingEnabled() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _ReservingEnabled
                End Get
                Set(ByVal value As Boolean)
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.ReservingEnabled, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _ReservingEnabled = value
                    End If
                End Set
            End Property

            Private _TurboEnabled As Boolean
            Property TurboEnabled() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _TurboEnabled
                End Get
                Set(ByVal value As Boolean)
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.TurboEnabled, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _TurboEnabled = value
                    End If
                End Set
            End Property

            Private _PromisedPaymentEnabled As Boolean
            Property PromisedPaymentEnabled() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _PromisedPaymentEnabled
                End Get
                Set(ByVal value As Boolean)
                    ' Saved under the DelayedFeeEnabled key.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.DelayedFeeEnabled, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _PromisedPaymentEnabled = value
                    End If
                End Set
            End Property

            Private _Reservation As Service
            Property Reservation() As Service
                Get
                    _Parent.CheckRefresh()
                    Return _Reservation
                End Get
                Set(ByVal value As Service)
                    ' Linked services are sent by GUID. The If test is the reverse of the one in
                    ' OptionsInfo but gives the same result: Nothing becomes 0.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.LinkedReservation, If(IsNothing(value) = False, value._GUID, 0))
                    If OK Then
                        _Parent.CheckRefresh()
                        _Reservation = value
                    End If
                End Set
            End Property

            Private _Turbo As Service
            Property Turbo() As Service
                Get
                    _Parent.CheckRefresh()
                    Return _Turbo
                End Get
                Set(ByVal value As Service)
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.LinkedTurbo, If(IsNothing(value) = False, value._GUID, 0))
                    If OK Then
                        _Parent.CheckRefresh()
                        _Turbo = value
                    End If
                End Set
            End Property

            Private _PromisedPayment As Service
            Property PromisedPayment() As Service
                Get
                    _Parent.CheckRefresh()
                    Return _PromisedPayment
                End Get
                Set(ByVal value As Service)
                    ' Saved under the LinkedDelayedPay key.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.LinkedDelayedPay, If(IsNothing(value) = False, value._GUID, 0))
                    If OK Then
                        _Parent.CheckRefresh()
                        _PromisedPayment = value
                    End If
                End Set
            End Property


            Private _UseTemporaryAccess As Boolean = False
            Property UseTemporaryAccess() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseTemporaryAccess
                End Get
                Set(ByVal value As Boolean)
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.UseTemporaryAccess, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _UseTemporaryAccess = value
                    End If
                End Set
            End Property

            Private _TemporaryAccess As Service
            Property TemporaryAccess() As Service
                Get
                    _Parent.CheckRefresh()
                    Return _TemporaryAccess
                End Get
                Set(ByVal value As Service)
                    ' Saved under the LinkedTemporaryAccess key. UseTemporaryAccess above is saved
                    ' separately, so the flag and the link can be set independently.
                    Dim OK As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Services, TariffServicesSetDataInfo.LinkedTemporaryAccess, If(IsNothing(value) = False, value._GUID, 0))
                    If OK Then
                        _Parent.CheckRefresh()
                        _TemporaryAccess = value
                    End If
                End Set
            End Property

            Friend _Parent As Tariff

            ''' <summary>
            ''' Stores the enable flags, the linked services and the parent. No server call is made.
            ''' </summary>
            Friend Sub New(ByVal ReservingEnabled_ As Boolean, ByVal TurboEnabled_ As Boolean, ByVal PromisedPaymentEnabled_ As Boolean, ByVal UseSMSinforming_ As Boolean, ByVal UseEmailInforming_ As Boolean, ByVal TariffOnLoadBalancing_ As Boolean, _
                           ByVal Reservation_ As Service, ByVal Turbo_ As Service, ByVal PromisedPayment_ As Service, ByVal Parent_ As Tariff, ByVal UseTemporaryAccess_ As Boolean, ByVal TemporaryAccess_ As Service)

                _ReservingEnabled = ReservingEnabled_
                _TurboEnabled = TurboEnabled_
                _PromisedPaymentEnabled = PromisedPaymentEnabled_
                _Reservation = Reservation_
                _Turbo = Turbo_
                _PromisedPayment = PromisedPayment_
                _TemporaryAccess = TemporaryAccess_
                _Parent = Parent_
                _UseTemporaryAccess = UseTemporaryAccess_

            End Sub
        End Class
    End Class

    ''' <summary>
    ''' A read-only snapshot of a money account (name, balance, comment) with its own time-based
    ''' refresh. Nothing in this class writes back to the API.
    ''' </summary>
    Public Class MoneyAccountInfo
        Friend _GUID As Long = 0
        Friend _Name As String = ""
        Friend _Money As Single = 0
        Friend _Comment As String = ""
        ''' <summary>
        ''' Starts at construction time, so the first automatic refresh is due only after
        ''' AutoUpdateInterval seconds.
        ''' </summary>
        Friend LastRefresh As Date = Now
        Friend API_Parent As API

        ''' <summary>
        ''' Returns without a refresh check, unlike the other getters.
        ''' </summary>
        Public ReadOnly Property GUID() As Long
            Get
                Return _GUID
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                CheckRefresh()
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Money() As Single
            Get
                CheckRefresh()
                Return _Money
            End Get
        End Property

        Public ReadOnly Property Comment() As String
            Get
                CheckRefresh()
                Return _Comment
            End Get
        End Property

        ''' <summary>
        ''' Reloads on demand through RefreshMe, even when AutoUpdate is off.
        ''' </summary>
        Public Sub Update()
            API_Parent.RefreshMe(Me, False)
        End Sub

        ''' <summary>
        ''' Reloads only when auto-update is on and more than AutoUpdateInterval seconds have passed
        ''' since LastRefresh.
        ''' </summary>
        Private Sub CheckRefresh()
            If Not API_Parent.AutoUpdate Then Exit Sub
            ' A LastRefresh in the future, for example after the system clock moved back, would
            ' give a negative age and block refreshing. Resetting it to MinValue makes the next
            ' test true at once.
            If Date.Compare(LastRefresh, Now) > 0 Then LastRefresh = Date.MinValue
            ' Example: with AutoUpdateInterval 60 and LastRefresh 75 seconds ago, 75 > 60, so
            ' RefreshMe runs. At exactly 60 seconds it does not, because the comparison is strict.
            If (Now - LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then API_Parent.RefreshMe(Me, False)
        End Sub

        Friend Sub New(ByVal GUID_ As Long, ByVal Name_ As String, ByVal Money_ As Single, ByVal Comment_ As String, ByVal Parent_API_ As API)
            _GUID = GUID_
            _Name = Name_
            _Money = Money_
            _Comment = Comment_
            API_Parent = Parent_API_
        End Sub
    End Class

    Partial Public Class Group
        Friend _GUID As Long = 0
        Public ReadOnly Property GUID() As Long
            Get
                Return _GUID
            End Get
        End Property

        ''' <summary>
        ''' Starts at construction time. CheckRefresh below measures the group's age from it.
        ''' </summary>
        Friend LastRefresh As Date = Now
        Public Sub Update()
            API_Parent.RefreshMe(Me, False)
        End Sub

        ''' <summary>
        ''' Uses the same freshness rule as MoneyAccountInfo.CheckRefresh. It is Private, yet
        ''' AutomatizationInfo calls it through _Parent, which VB allows for a nested type.
        ''' </summary>
        Private Sub CheckRefresh()
            If Not API_Parent.AutoUpdate Then Exit Sub
            If Date.Compare(LastRefresh, Now) > 0 Then LastRefresh = Date.MinValue
            If (Now - LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then API_Parent.RefreshMe(Me, False)
        End Sub

        Friend _Name As String = ""
        Property Name() As String
            Get
                CheckRefresh()
                Return _Name
            End Get
            Set(ByVal value As String)
                ' The name is saved through SetGroupData under the Automatization selector with
                ' the Name key. It is cached only on success.
                Dim OK As Boolean = API_Parent.SetGroupData(Me._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.Name, value)
                If OK Then
                    CheckRefresh()
                    _Name = value
                End If
            End Set
        End Property


        Partial Public Class AutomatizationInfo
            Public Property AutoAddClientsOnlyOnCreate() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _AutoAddClientsOnlyOnCreate
                End Get
                Set(ByVal value As Boolean)
                    ' Saved with the group's GUID under the AutoAddClientsOnlyOnCreate key.
                    Dim OK As Boolean = _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.AutoAddClientsOnlyOnCreate, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _AutoAddClientsOnlyOnCreate = value
                    End If
                End Set
            End Property

            Property UseScripts() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseScripts
                End Get
                Set(ByVal value As Boolean)
                    Dim OK As Boolean = _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.UseScripts, value)
                    If OK Then
                        _Parent.CheckRefresh()
                        _UseScripts = value
                    End If
                End Set
            End Property

            Private _OnScript As Script
            Property OnScript() As Script
                Get
                    _Parent.CheckRefresh()
                    Return _OnScript
                End Get
                Set(ByVal value As Script)
                    ' Scripts are sent through their public GUID property. Nothing becomes 0,
                    ' which clears the link.
                    Dim OK As Boolean = _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.OnScript, If(IsNothing(value), 0, value.GUID))
                    If OK Then
                        _Parent.CheckRefresh()
                        _OnScript = value
                    End If
                End Set
            End Property

            Private _OffScript As Script
            Property OffScript() As Script
                Get
                    _Parent.CheckRefresh()
                    Return _OffScript
                End Get
                Set(ByVal value As Script)
                    Dim OK As Boolean = _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.OffScript, If(IsNothing(value), 0, value.GUID))
                    If OK Then
                        _Parent.CheckRefresh()
                        _OffScript = value
                    End If
                End Set
            End Property

            Private _TelnetConnection As TelnetConnection

            ''' <summary>
            ''' При создании пользователя - если его IP адрес будет попадать в диапазон, он будет автоматически переноситься в эту группу
            ''' </summary>
            Private _AutoAddRanges As List(Of IPRange)

            ''' <summary>
            ''' The owning group supplies the GUID, the API and the refresh check.
            ''' </summary>
            Friend _Parent As Group

        End Class


        ''' <summary>
        ''' These are public fields, not properties. Dispose sets both to Nothing.
        ''' </summary>
        Public Automatization As AutomatizationInfo

        Public Options As OptionsInfo


        ''' <summary>
        ''' Caches an upper-case copy of the name in _NameUP. Name_ must not be Nothing, because
        ''' ToUpper would throw.
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Long, ByVal Name_ As String, ByVal Parent_API_ As API)
            _GUID = GUID_
            _Name = Name_
            _NameUP = Name_.ToUpper
            API_Parent = Parent_API_
        End Sub

        Friend _NameUP As String = ""

        Friend API_Parent As API

        ''' <summary>
        ''' Returns all clients of the group by passing an empty login and GUID 0 to
        ''' GetUsersFromGroup.
        ''' </summary>
        Public Function GetClients() As ReadOnlyCollection(Of Client)
            Return API_Parent.GetUsersFromGroup(Me, "", 0)
        End Function

        ''' <summary>
        ''' Single-client lookups go through GetUsersFromGroup2. This overload passes the GUID with
        ''' an empty login, and the next one passes the login with GUID 0.
        ''' </summary>
        Public Function GetClients(ClientGUID As Long) As Client
            Return API_Parent.GetUsersFromGroup2(Me, "", ClientGUID)
        End Function

        Public Function GetClients(ClientLogin As String) As Client
            Return API_Parent.GetUsersFromGroup2(Me, ClientLogin, 0)
        End Function

        ''' <summary>
        ''' Dispose runs whether or not the API removal succeeded. After any call the object has
        ''' GUID 0 and Nothing for its names and sub-objects, so the returned Boolean is the only
        ''' record of success.
        ''' </summary>
        Public Function Remove() As Boolean
            Dim Res As Boolean = API_Parent.RemoveGroup(Me)
            Dispose()
            Return Res
        End Function

        ''' <summary>
        ''' Clears the identity and the sub-objects but keeps API_Parent, so Update and refresh
        ''' checks still reach the API. Assigning Nothing to the Long _GUID sets it to 0.
        ''' </summary>
        Friend Sub Dispose()
            Automatization = Nothing
            Options = Nothing
            _GUID = Nothing
            _Name = Nothing
            _NameUP = Nothing
        End Sub

    End Class


End Class
