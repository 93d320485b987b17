' Holds cached, editable views of one tariff's settings, split into billing-period rules,
' automation hooks, and billing and variable traffic cost data. Every getter first calls the
' owning tariff's CheckRefresh and then returns a private cached field. Every setter sends the new
' value to API_Parent through SetTariffData or SetSpeedAndTimeInterval2, keyed by the tariff's
' _GUID, a settings group and a parameter enum, and updates the cache only when that call reports
' success. List-shaped data (auto-add IP ranges, variable cost intervals) is changed only through
' add and remove methods, which then call RefreshMe so the whole tariff reloads. The Friend
' constructors are fed by the owning Tariff and must receive a non-null parent, because every
' accessor dereferences _Parent.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Net.Sockets
Imports System.Collections.ObjectModel

Partial Public Class API
    Partial Public Class Tariff
        Partial Public Class TarifficationInfo
            ''' <summary>
            ''' Friend fields such as this one are not assigned by the constructor below, so they
            ''' keep their initializer values unless code in the same assembly writes them directly.
            ''' </summary>
            Friend _NoPayAtLastDays As Single = 0.0!
            Friend _SimpleQueueParent As String = ""
            Friend _UseBlockTariff As Boolean = True
            Private _SubscriptionFee As Single = 0.0!
            Private _PortFee As Single = 0.0!
            ''' <summary>
            ''' Starts at 999 rather than 0, so a newly built object has this day limit effectively
            ''' open until something in the assembly overwrites it.
            ''' </summary>
            Friend _PortFeeMaxDays As Integer = 999
            Friend _PayIfstopedDays As Integer = 0
            Friend _PayIfStopedType As Integer = 0
            Friend _GracePeriod As Integer = 0
            Private _InputTrafficCost As Single = 0.0!
            Private _OutputTrafficCost As Single = 0.0!
            Private _Credit As Single = 0.0!
            Private _CreditSpeedType As SpeedWhenCreditType = SpeedWhenCreditType.PercentageOfBaseLimit
            ''' <summary>
            ''' Typed Object, so the Single passed to the constructor is stored boxed; readers must
            ''' convert it back rather than assume an Integer.
            ''' </summary>
            Private _CreditSpeed As Object = 0
            Private _PaymentType As TariffPaymentType = TariffPaymentType.PrePayment
            Private _TarifficationPeriod As TarifficationPeriodType = TarifficationPeriodType.Everymonth
            Private _TarifficationMonthPeriod As TarifficationMonthPeriodType = TarifficationMonthPeriodType.FromDateToDate
            ''' <summary>
            ''' Starts at 10, not 0, so until the constructor overwrites it a nonzero traffic
            ''' minimum is in effect.
            ''' </summary>
            Private _MinTrafficForSubscriptionFee As Single = 10.0!

            Private _PartialFee As Boolean = True
            Private _PartialFeeType As PartialFeeTypeInfo = PartialFeeTypeInfo.Always
            ''' <summary>
            ''' Only meaningful together with _PartialFee and _PartialFeeType; the three are filled
            ''' as a group by the constructor.
            ''' </summary>
            Private _PartPayAfterDays As Integer = 15
            Private _AfterBlockMonthPaymentNeeded As Boolean = False
            Private _PayIfStoped As Boolean = False

            ''' <summary>
            ''' Starts at 1, so an instance built without a constructor argument would fee on the
            ''' first day.
            ''' </summary>
            Private _TariffFeeDay As Integer = 1
            Private _BlockIfNoMoneyToFee As Boolean = False
            Private _AfterLeaveTariffRecalculateBalance As Boolean = False
            Friend _AfterEndTarifUseRecalculate As Boolean = False
            Private _FullFeeAtFirstMonth As Boolean = False
            Private _UseTariffFeeTime As Boolean = False
            ''' <summary>
            ''' The "HH:MM" default is five characters and passes IsDate, so it already satisfies
            ''' the checks in the FeeTime setter.
            ''' </summary>
            Private _FeeTime As String = "00:00"

            ''' <summary>
            ''' The first of many properties sharing one pattern, so the notes here apply to the
            ''' rest: reading refreshes the parent tariff before returning the cache, and writing
            ''' goes to the server under the Tariffication group before anything local changes.
            ''' </summary>
            Public Property TariffFeeDay As Integer
                Get
                    _Parent.CheckRefresh()
                    Return _TariffFeeDay
                End Get
                Set(value As Integer)
                    ' The tariff is identified by _Parent._GUID, and the parameter by a
                    ' TariffParamsInfo member; a mismatched enum member here would silently write
                    ' a different setting on the server.
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.TariffFeeDay, value)
                    ' In a single-line If, both statements after the colon belong to Then. A
                    ' failed call therefore leaves the cache untouched. On success the refresh
                    ' runs first and the assignment runs after it, so the field ends up holding
                    ' the value just sent.
                    If R Then _Parent.CheckRefresh() : _TariffFeeDay = value
                End Set
            End Property

            Public Property BlockIfNoMoneyToFee As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _BlockIfNoMoneyToFee
                End Get
                Set(value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.BlockIfNoMoneyToFee, value)
                    If R Then _Parent.CheckRefresh() : _BlockIfNoMoneyToFee = value
                End Set
            End Property

            Public Property AfterLeaveTariffRecalculateBalance As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _AfterLeaveTariffRecalculateBalance
                End Get
                Set(value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.AfterLeaveTariffRecalculateBalance, value)
                    If R Then _Parent.CheckRefresh() : _AfterLeaveTariffRecalculateBalance = value
                End Set
            End Property

            Public Property AfterEndTarifUseRecalculate As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _AfterEndTarifUseRecalculate
                End Get
                Set(value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.AfterEndTarifUseRecalculate, value)
                    If R Then _Parent.CheckRefresh() : _AfterEndTarifUseRecalculate = value
                End Set
            End Property

            Public Property FullFeeAtFirstMonth As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _FullFeeAtFirstMonth
                End Get
                Set(value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.FullFeeAtFirstMonth, value)
                    If R Then _Parent.CheckRefresh() : _FullFeeAtFirstMonth = value
                End Set
            End Property

            Public Property UseTariffFeeTime As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseTariffFeeTime
                End Get
                Set(value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.UseTariffFeeTime, value)
                    If R Then _Parent.CheckRefresh() : _UseTariffFeeTime = value
                End Set
            End Property

            ''' <summary>
            ''' The only setter in this class that validates text before contacting the server. Both
            ''' checks must pass, or the server is never called.
            ''' </summary>
            Public Property FeeTime As String
                Get
                    _Parent.CheckRefresh()
                    Return _FeeTime
                End Get
                Set(value As String)
                    ' A length between 3 and 5 admits forms such as "9:5", "9:30" and "23:45". For
                    ' example, "12:00:00" has a length of 8 and throws here before IsDate is
                    ' tried.
                    If value.Length < 3 Or value.Length > 5 Then Throw New Exception("Bad time!")
                    ' IsDate uses the Visual Basic date parser, so "25:00" passes the length test
                    ' but fails here and reaches the same "Bad time!" exception.
                    If IsDate(value) Then
                        Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.FeeTime, value)
                        If R Then _Parent.CheckRefresh() : _FeeTime = value
                    Else
                        Throw New Exception("Bad time!")
                    End If
                End Set
            End Property


            ''' <summary>
            ''' Only the enum values 0 and 1 are accepted. Anything else, including a cast integer
            ''' such as 2, throws before the server is called.
            ''' </summary>
            Public Property SpeedWhenBlockedType As SpeedWhenBlockedType
                Get
                    _Parent.CheckRefresh()
                    Return _SpeedWhenBlockedType
                End Get
                Set(value As SpeedWhenBlockedType)
                    ' Or is not short-circuiting, but both comparisons are cheap and side-effect
                    ' free, so evaluating both changes nothing.
                    If value < 0 Or value > 1 Then Throw New Exception("Bad value!")
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.SpeedWhenBlockedType, value)
                    If R Then _Parent.CheckRefresh() : _SpeedWhenBlockedType = value
                End Set
            End Property

            ''' <summary>
            ''' No range check is made on the speed itself; the server's result alone decides
            ''' whether the cache changes.
            ''' </summary>
            Public Property SpeedWhenBlocked As Integer
                Get
                    _Parent.CheckRefresh()
                    Return _SpeedWhenBlocked
                End Get
                Set(value As Integer)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.SpeedWhenBlocked, value)
                    If R Then _Parent.CheckRefresh() : _SpeedWhenBlocked = value
                End Set
            End Property

            Public Property FreeTraffic As Single
                Get
                    _Parent.CheckRefresh()
                    Return _FreeTraffic
                End Get
                Set(value As Single)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.FreeTraffic, value)
                    If R Then _Parent.CheckRefresh() : _FreeTraffic = value
                End Set
            End Property

            ''' <summary>
            ''' Accepts any Object and passes it to the server unchanged, but caches it as a Long.
            ''' </summary>
            Public Property FreeTime As Object
                Get
                    _Parent.CheckRefresh()
                    Return _FreeTime
                End Get
                Set(value As Object)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.FreeTime, value)
                    ' CLng rounds half to even, so a value of 12.5 is cached as 12 and 13.5 as 14.
                    ' The server received the unrounded value, so the two can differ until the
                    ' next refresh reloads it.
                    If R Then _Parent.CheckRefresh() : _FreeTime = CLng(value)
                End Set
            End Property

            ''' <summary>
            ''' The server key for this property is TariffParamsInfo.PeriodLen, not a member named
            ''' after FeePeriod; keep that mapping if either name changes.
            ''' </summary>
            Public Property FeePeriod As Single
                Get
                    _Parent.CheckRefresh()
                    Return _FeePeriod
                End Get
                Set(value As Single)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PeriodLen, value)
                    If R Then _Parent.CheckRefresh() : _FeePeriod = value
                End Set
            End Property


            ''' <summary>
            ''' Copies the loaded settings into the cache fields without calling the server. Parent_
            ''' is stored last among the core values, but nothing here reads _Parent, so the
            ''' assignment order inside the constructor does not matter.
            ''' </summary>
            Friend Sub New(ByVal SubscriptionFee_ As Single, ByVal PortFee_ As Single, ByVal InputTrafficCost_ As Single, ByVal OutputTrafficCost_ As Single, ByVal Credit_ As Single, ByVal CreditSpeed_ As Single, ByVal CreditSpeedType_ As SpeedWhenCreditType, ByVal PaymentType_ As TariffPaymentType, ByVal TarifficationPeriod_ As TarifficationPeriodType, ByVal TarifficationMonthPeriod_ As TarifficationMonthPeriodType, ByVal TariffFeeDay_ As Integer, ByVal PayIfActive_ As Boolean, ByVal MinTrafficForSubscriptionFee_ As Single, ByVal PartialFee_ As Boolean, ByVal PayIfStoped_ As Boolean, ByVal BlockIfNoMoneyToFee_ As Boolean, ByVal AfterLeaveTariffRecalculateBalance_ As Boolean, ByVal FullFeeAtFirstMonth_ As Boolean, ByVal UseTariffFeeTime_ As Boolean, ByVal FeeTime_ As String, ByVal SpeedWhenBlockedType_ As SpeedWhenBlockedType, ByVal SpeedWhenBlocked_ As Integer, ByVal FreeTraffic_ As Single, ByVal FeePeriod_ As Single, ByVal Parent_ As Tariff, ByVal AfterBlockMonthPaymentNeeded_ As Boolean, ByVal PartialFeeType_ As PartialFeeTypeInfo, ByVal PartPayAfterDays_ As Integer)
                _SubscriptionFee = SubscriptionFee_
                _PortFee = PortFee_
                _Credit = Credit_
                _InputTrafficCost = InputTrafficCost_
                _OutputTrafficCost = OutputTrafficCost_
                _CreditSpeedType = CreditSpeedType_
                ' A Single is assigned to the Object field, so _CreditSpeed holds a boxed Single
                ' even though its initializer was an Integer 0.
                _CreditSpeed = CreditSpeed_
                _PaymentType = PaymentType_
                _TarifficationPeriod = TarifficationPeriod_
                _TarifficationMonthPeriod = TarifficationMonthPeriod_
                _PayIfActive = PayIfActive_
                _MinTrafficForSubscriptionFee = MinTrafficForSubscriptionFee_
                _PartialFee = PartialFee_
                _PayIfStoped = PayIfStoped_
                _TariffFeeDay = TariffFeeDay_
                _BlockIfNoMoneyToFee = BlockIfNoMoneyToFee_
                _AfterLeaveTariffRecalculateBalance = AfterLeaveTariffRecalculateBalance_
                _FullFeeAtFirstMonth = FullFeeAtFirstMonth_
                _UseTariffFeeTime = UseTariffFeeTime_
                _FeeTime = FeeTime_
                _SpeedWhenBlockedType = SpeedWhenBlockedType_
                _SpeedWhenBlocked = SpeedWhenBlocked_
                _FreeTraffic = FreeTraffic_
                _FeePeriod = FeePeriod_
                ' Every property accessor in this class goes through _Parent, so an instance built
                ' with a Nothing parent throws on first use.
                _Parent = Parent_
                _AfterBlockMonthPaymentNeeded = AfterBlockMonthPaymentNeeded_
                _PartialFeeType = PartialFeeType_
                _PartPayAfterDays = PartPayAfterDays_
            End Sub

        End Class

        ''' <summary>
        ''' Holds a tariff's automation settings: caller-ID handling, on and off scripts, telnet
        ''' commands and connection, and auto-add client IP ranges. Script and telnet references are
        ''' cached as objects but sent to the server as GUIDs.
        ''' </summary>
        Public Class AutomatizationInfo
            Private _PPPcallerID As PPPcallerIDType = PPPcallerIDType.NotUsed
            Private _UseScripts As Boolean = False
            Private _OnScript As Script
            Private _OffScript As Script
            Private _UseTelnets As Boolean = False
            Private _TelnetOnCommands As String = ""
            Private _TelnetOffCommands As String = ""
            Private _TelnetConnection As TelnetConnection
            Private _AutoAddClients As Boolean = False
            ''' <summary>
            ''' Never assigned a new list here; it holds exactly the list instance passed to the
            ''' constructor.
            ''' </summary>
            Private _AutoAddRanges As List(Of IPRange)

            ''' <summary>
            ''' Friend so the owning Tariff can rebind it. All reads and writes in this class route
            ''' through it.
            ''' </summary>
            Friend _Parent As Tariff

            Public Property PPPcallerID As PPPcallerIDType
                Get
                    _Parent.CheckRefresh()
                    Return _PPPcallerID
                End Get
                Set(ByVal value As PPPcallerIDType)
                    ' The accepted span is -1 to 2, wider than the 0 to 1 check on
                    ' SpeedWhenBlockedType, so the enum has a member at -1.
                    If value < -1 Or value > 2 Then Throw New Exception("Bad value!")
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.PPPcallerID, value)
                    If R Then _Parent.CheckRefresh() : _PPPcallerID = value
                End Set
            End Property

            Public Property UseScripts As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseScripts
                End Get
                Set(ByVal value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.UseScripts, value)
                    If R Then _Parent.CheckRefresh() : _UseScripts = value
                End Set
            End Property

            ''' <summary>
            ''' The cached Script object and the server value differ in form: the server is given
            ''' only its GUID.
            ''' </summary>
            Public Property OnScript As Script
                Get
                    _Parent.CheckRefresh()
                    Return _OnScript
                End Get
                Set(ByVal value As Script)
                    ' Nothing is sent as 0. The constructor ignores ids of 10000 or less, so
                    ' clearing the script survives a reload as Nothing.
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.OnScript, If(IsNothing(value), 0, value.GUID))
                    If R Then _Parent.CheckRefresh() : _OnScript = value
                End Set
            End Property

            Public Property OffScript As Script
                Get
                    _Parent.CheckRefresh()
                    Return _OffScript
                End Get
                Set(ByVal value As Script)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.OffScript, If(IsNothing(value), 0, value.GUID))
                    If R Then _Parent.CheckRefresh() : _OffScript = value
                End Set
            End Property

            Public Property UseTelnets As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseTelnets
                End Get
                Set(ByVal value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.UseTelnets, value)
                    If R Then _Parent.CheckRefresh() : _UseTelnets = value
                End Set
            End Property

            Public Property TelnetOnCommands As String
                Get
                    _Parent.CheckRefresh()
                    Return _TelnetOnCommands
                End Get
                Set(ByVal value As String)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.TelnetOnCommands, value)
                    If R Then _Parent.CheckRefresh() : _TelnetOnCommands = value
                End Set
            End Property

            Public Property TelnetOffCommands As String
                Get
                    _Parent.CheckRefresh()
                    Return _TelnetOffCommands
                End Get
                Set(ByVal value As String)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.TelnetOffCommands, value)
                    If R Then _Parent.CheckRefresh() : _TelnetOffCommands = value
                End Set
            End Property

            ''' <summary>
            ''' Follows the same object-to-GUID mapping as the script properties, with 0 meaning no
            ''' connection.
            ''' </summary>
            Public Property TelnetConnection As TelnetConnection
                Get
                    _Parent.CheckRefresh()
                    Return _TelnetConnection
                End Get
                Set(ByVal value As TelnetConnection)
                    ' On reload, the constructor resolves the stored GUID back into an object
                    ' through FindTelnetIndexFromGUID, so the round trip depends on both sides
                    ' using the same GUID.
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.TelnetConnection, If(IsNothing(value), 0, value.GUID))
                    If R Then _Parent.CheckRefresh() : _TelnetConnection = value
                End Set
            End Property

            Public Property AutoAddClients As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _AutoAddClients
                End Get
                Set(ByVal value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.AutoAddClients, value)
                    If R Then _Parent.CheckRefresh() : _AutoAddClients = value
                End Set
            End Property

            ''' <summary>
            ''' Returns a read-only wrapper over the current list, so callers cannot add or remove
            ''' entries directly and must use AddAutoAddClientsRange and RemoveAutoAddClientsRange.
            ''' </summary>
            Public ReadOnly Property AutoAddRanges As ReadOnlyCollection(Of IPRange)
                Get
                    _Parent.CheckRefresh()
                    Return _AutoAddRanges.AsReadOnly
                End Get
            End Property

            ''' <summary>
            ''' Validates both addresses, sends them to the server as one "first||last" string, and
            ''' turns a successful server result into a new IPRange carrying the GUID the server
            ''' returned.
            ''' </summary>
            Public Function AddAutoAddClientsRange(ByVal FirstIP As String, ByVal LastIP As String) As IPRange
                ' CheckIP is called with False as its second argument in all four checks; both
                ' addresses must pass before any ordering check happens.
                If Core.CheckIP(FirstIP, False) = False Then Throw New Exception("Bad first IP!")
                If Core.CheckIP(LastIP, False) = False Then Throw New Exception("Bad last IP!")
                ' Both checks above already throw on failure, so this block runs only with two
                ' valid addresses.
                If Core.CheckIP(FirstIP, False) = True And Core.CheckIP(LastIP, False) = True Then
                    If Core.ConvertIPtoLong(FirstIP) > Core.ConvertIPtoLong(LastIP) Then Throw New Exception("First IP cannot be greater than last IP!")
                End If

                ' The result of SetTariffData is read as a Long here, unlike in the property
                ' setters, because it carries the new range's GUID.
                Dim R As Long = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.Add_AutoAddRanges, FirstIP & "||" & LastIP)
                ' Only results above 10000 count as success, the same threshold the constructor
                ' uses for script and telnet ids. A result of 10523, for example, triggers a full
                ' reload of the tariff.
                If R > 10000 Then _Parent.API_Parent.RefreshMe(_Parent, False)
                ' Any result of 10000 or less, such as 0, returns Nothing without refreshing, so
                ' callers must check for Nothing.
                If R <= 10000 Then Return Nothing

                ' The returned object is built locally from the inputs and the server GUID. It is
                ' separate from whatever instance RefreshMe puts into _AutoAddRanges.
                Dim RangeTMP As New IPRange(FirstIP, LastIP, R, _Parent, _Parent.API_Parent)

                Return RangeTMP
            End Function

            ''' <summary>
            ''' Identifies the range to the server by its _GUID only; the addresses held in the
            ''' object play no part.
            ''' </summary>
            Public Function RemoveAutoAddClientsRange(ByVal Range As IPRange) As Boolean
                Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Automatization, TariffAutomatizationSetDataInfo.Remove_AutoAddRanges, Range._GUID)
                ' A successful removal reloads the whole tariff so AutoAddRanges no longer lists
                ' the range. A failure returns False with no reload.
                If R Then _Parent.API_Parent.RefreshMe(_Parent, False)
                Return R
            End Function

            ''' <summary>
            ''' Receives scripts and the telnet connection as raw Long ids and resolves them to
            ''' objects. Ids of 10000 or less leave the matching field as Nothing.
            ''' </summary>
            Friend Sub New(ByVal PPPcallerID_ As PPPcallerIDType, ByVal UseScripts_ As Boolean, ByVal OnScript_ As Long, ByVal OffScript_ As Long, ByVal UseTelnets_ As Boolean, ByVal TelnetConnection_ As Long, ByVal TelnetOnCommands_ As String, ByVal TelnetOffCommands_ As String, ByVal AutoAddClients_ As Boolean, ByVal AutoAddRanges_ As List(Of IPRange), ByVal Tariff_ As Tariff)
                _Parent = Tariff_
                _PPPcallerID = PPPcallerID_
                _UseScripts = UseScripts_
                _UseTelnets = UseTelnets_
                _TelnetOnCommands = TelnetOnCommands_
                _TelnetOffCommands = TelnetOffCommands_

                ' Only ids above 10000 are looked up; anything lower, including 0 written by the
                ' setters for Nothing, leaves _TelnetConnection unset.
                If TelnetConnection_ > 10000 Then
                    ' This exact id is not looked up by GUID. The field takes whatever
                    ' GetAnyTelnetConnection returns instead.
                    If TelnetConnection_ = 77777777777 Then
                        _TelnetConnection = _Parent.API_Parent.GetAnyTelnetConnection
                    Else
                        _TelnetConnection = _Parent.API_Parent.FindTelnetIndexFromGUID(TelnetConnection_)
                    End If

                End If
                ' Both script fields use the same lookup. The two ids are resolved independently,
                ' so one may be set while the other stays Nothing.
                If OnScript_ > 10000 Then _OnScript = _Parent.API_Parent.FindScriptIndexFromGUID(OnScript_)
                If OffScript_ > 10000 Then _OffScript = _Parent.API_Parent.FindScriptIndexFromGUID(OffScript_)
                _AutoAddClients = AutoAddClients_
                ' Stores the caller's list itself; later changes the loader makes to that list
                ' show through AutoAddRanges.
                _AutoAddRanges = AutoAddRanges_
            End Sub


        End Class

        Partial Public Class BillingInfo
            ''' <summary>
            ''' Not given an initializer, unlike most fields here, so it is 0 until the constructor
            ''' sets it.
            ''' </summary>
            Private _DefaultBalance As Single
            Private _DefaultBalanceAlgoritm As TariffDefaultBalanceType = TariffDefaultBalanceType.BalanceAfterDebitingSubscriptionFee
            Private _BlockWithoutMikroAgent As Boolean
            Private _InputTrafWithOutput As Boolean
            ''' <summary>
            ''' Starts as a fresh empty list, but the constructor replaces it with the list passed
            ''' in.
            ''' </summary>
            Friend _VariableTrafficCost As New List(Of VariableTrafficCostInfo)
            Private _UsrVariableTrafficCost As Boolean
            ''' <summary>
            ''' Public fields, not properties, so reading them skips CheckRefresh and writing them
            ''' never reaches the server.
            ''' </summary>
            Public SpeedLimits As SpeedLimitsInfo
            ''' <summary>
            ''' Neither this field nor DayTrafLimits is set by the constructor, so both stay Nothing
            ''' unless assigned after construction.
            ''' </summary>
            Public MonthTrafLimits As MonthLimitsInfo
            Public DayTrafLimits As DayLimitsInfo
            Friend _Parent As Tariff

            ''' <summary>
            ''' The Billing-group setters use TariffBillingSetDataInfo members as keys, not
            ''' TariffParamsInfo.
            ''' </summary>
            Public Property DefaultBalance As Single
                Get
                    _Parent.CheckRefresh()
                    Return _DefaultBalance
                End Get
                Set(value As Single)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Billing, TariffBillingSetDataInfo.DefaultBalance, value)
                    If R Then _Parent.CheckRefresh() : _DefaultBalance = value
                End Set
            End Property

            Public Property DefaultBalanceAlgoritm As TariffDefaultBalanceType
                Get
                    _Parent.CheckRefresh()
                    Return _DefaultBalanceAlgoritm
                End Get
                Set(value As TariffDefaultBalanceType)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Billing, TariffBillingSetDataInfo.DefaultBalanceAlgoritm, value)
                    If R Then _Parent.CheckRefresh() : _DefaultBalanceAlgoritm = value
                End Set
            End Property

            Public Property BlockWithoutMikroAgent As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _BlockWithoutMikroAgent
                End Get
                Set(value As Boolean)
                    ' The server key is BlockWithoutAgent, a shorter name than the property's.
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Billing, TariffBillingSetDataInfo.BlockWithoutAgent, value)
                    If R Then _Parent.CheckRefresh() : _BlockWithoutMikroAgent = value
                End Set
            End Property

            Public Property InputTrafWithOutput As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _InputTrafWithOutput
                End Get
                Set(value As Boolean)
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Billing, TariffBillingSetDataInfo.InputTrafWithOutput, value)
                    If R Then _Parent.CheckRefresh() : _InputTrafWithOutput = value
                End Set
            End Property

            ''' <summary>
            ''' Same read-only wrapper pattern as AutoAddRanges; intervals are added through
            ''' AddVariableTrafficCostInterval.
            ''' </summary>
            Public ReadOnly Property VariableTrafficCost As ReadOnlyCollection(Of VariableTrafficCostInfo)
                Get
                    _Parent.CheckRefresh()
                    Return _VariableTrafficCost.AsReadOnly
                End Get
            End Property

            ''' <summary>
            ''' Adds a timed cost interval on the server and reloads the tariff on success. It
            ''' returns only a Boolean, so callers find the new interval by reading
            ''' VariableTrafficCost afterward.
            ''' </summary>
            Public Function AddVariableTrafficCostInterval(ByVal StartHour As Integer, ByVal EndHour As Integer, ByVal InputTrafficCost As Single, ByVal OutputTrafficCost As Single, ByVal Correction As Single, ByVal Comment As String, ByVal Day_ As Integer) As Boolean
                ' Nothing is passed as the interval because none exists yet. The argument array
                ' order (start hour, end hour, input cost, output cost, correction, comment, a
                ' fixed True, day) must match what SetSpeedAndTimeInterval2 expects for
                ' AddInterval.
                Dim R As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Nothing, SpeedAndTimeIntervalType.AddInterval, New Object() {StartHour, EndHour, InputTrafficCost, OutputTrafficCost, Correction, Comment, True, Day_})
                ' The reload is what makes the new interval appear locally. Without it,
                ' VariableTrafficCost would keep showing the old set.
                If R Then _Parent.API_Parent.RefreshMe(_Parent, False)
                Return R
            End Function

            Public Property UsrVariableTrafficCost As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UsrVariableTrafficCost
                End Get
                Set(value As Boolean)
                    ' The server key is UseTimePay, a different name from the property.
                    Dim R As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Billing, TariffBillingSetDataInfo.UseTimePay, value)
                    If R Then _Parent.CheckRefresh() : _UsrVariableTrafficCost = value
                End Set
            End Property

            ''' <summary>
            ''' SpeedLimits is the only one of the three limit fields the constructor sets.
            ''' </summary>
            Friend Sub New(ByVal DefaultBalance_ As Single, ByVal DefaultBalanceAlgoritm_ As TariffDefaultBalanceType, ByVal BlockWithoutMikroAgent_ As Boolean, ByVal InputTrafWithOutput_ As Boolean, ByVal UsrVariableTrafficCost_ As Boolean, ByVal VariableTrafficCost_ As List(Of VariableTrafficCostInfo), ByVal Parent_ As Tariff, ByVal SpeedLimits_ As SpeedLimitsInfo)
                _DefaultBalance = DefaultBalance_
                _DefaultBalanceAlgoritm = DefaultBalanceAlgoritm_
                _BlockWithoutMikroAgent = BlockWithoutMikroAgent_
                _InputTrafWithOutput = InputTrafWithOutput_
                ' Replaces the empty list created by the field initializer with the caller's list
                ' instance.
                _VariableTrafficCost = VariableTrafficCost_
                _UsrVariableTrafficCost = UsrVariableTrafficCost_
                _Parent = Parent_
                SpeedLimits = SpeedLimits_
            End Sub

            Partial Public Class VariableTrafficCostInfo

                ''' <summary>
                ''' Friend so the loader can fill these fields directly. The public setters below go
                ''' through the server instead.
                ''' </summary>
                Friend _InputTrafficCost As Single
                Friend _OutputTrafficCost As Single
                Friend _Correction As Single
                Friend _DayOfWeek As DayOfWeekType
                Friend _Parent As Tariff

                ''' <summary>
                ''' The only accessor in this class that skips CheckRefresh; the GUID identifies the
                ''' interval and is returned straight from the field.
                ''' </summary>
                Public ReadOnly Property GUID As Long
                    Get
                        Return _GUID
                    End Get
                End Property

                Public Property StartHour As Integer
                    Get
                        _Parent.CheckRefresh()
                        Return _StartHour
                    End Get
                    Set(value As Integer)
                        ' Passes Me so the server call knows which interval of the tariff to
                        ' change, together with the tariff's own _GUID.
                        Dim R As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.StartHour, value)
                        If R Then _Parent.CheckRefresh() : _StartHour = value
                    End Set
                End Property

                Public Property EndHour As Integer
                    Get
                        _Parent.CheckRefresh()
                        Return _EndHour
                    End Get
                    Set(value As Integer)
                        Dim R As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.EndHour, value)
                        If R Then _Parent.CheckRefresh() : _EndHour = value
                    End Set
                End Property

                Public Property InputTrafficCost As Single
                    Get
                        _Parent.CheckRefresh()
                        Return _InputTrafficCost
                    End Get
                    Set(value As Single)
                        ' The cost is sent under the InputSpeedLimit interval type. The same call
                        ' family serves speed intervals, and this member is the key used for input
                        ' cost.
                        Dim R As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.InputSpeedLimit, value)
                        If R Then _Parent.CheckRefresh() : _InputTrafficCost = value
                    End Set
                End Property

                Public Property OutputTrafficCost As Single
                    Get
                        _Parent.CheckRefresh()
                        Return _OutputTrafficCost
                    End Get
                    Set(value As Single)
                        ' Mirrors InputTrafficCost, using OutputSpeedLimit as the key for the
                        ' output cost.
                        Dim R As Boolean = _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.OutputSpeedLimit, value)
                        If R Then _Parent.CheckRefresh() : _OutputTrafficCost = value
                    End Set
                End Property

            End Class
        End Class
    End Class

End Class
