' Exposes a tariff's billing settings as properties: variable traffic cost intervals, speed limits
' with their day-and-time intervals, and monthly and daily traffic limits. Every getter except
' SpeedAndTimeInterval.GUID first calls CheckRefresh on the owning Tariff, then returns a cached
' field. Setters call one of API_Parent's SetSpeedAndTimeInterval2, SetSpeedAndTimeInterval3,
' SetSpeedLimits2 or SetTrafficLimitInfoForTariff with the tariff and an enum naming the field,
' and change the cached field only when that call returns True. Adding or removing an interval
' instead reloads the whole tariff with RefreshMe, so the interval list is rebuilt rather than
' edited in place. The constructors shown are Friend and take the parent Tariff that every
' property later depends on.
Imports System.Collections.ObjectModel

Partial Public Class API

	Partial Public Class Tariff

		Partial Public Class BillingInfo

			Partial Public Class VariableTrafficCostInfo
				''' <summary>
				''' These fields have no public setters here; the constructor fills them, and they
				''' reach the API along with the object itself whenever a setter passes Me.
				''' </summary>
				Friend _GUID As Long = 0
				Friend _StartHour As Integer = 0
				Friend _EndHour As Integer = 0
				''' <summary>
				''' Starts as an empty string, but the constructor overwrites it with whatever
				''' Comment_ holds, Nothing included.
				''' </summary>
				Friend _Comment As String = ""

				''' <summary>
				''' Get correction for variable time - RADIUS only.
				''' Setting correction is not supported yet.
				''' </summary>
				Public Property Correction As Single
					Get
						' Whatever CheckRefresh updates on the parent tariff is in place before
						' the cached field is returned.
						_Parent.CheckRefresh()
						Return _Correction
					End Get
					Set(value As Single)
						' supported only for RADIUS
						If _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.Priority, value) Then
							' CheckRefresh runs before the assignment, so if it reloads the
							' tariff's fields, the value just sent is still what ends up cached.
							_Parent.CheckRefresh()
							_Correction = value
						End If
					End Set
				End Property

				''' <summary>
				''' Set/get comment for SpeedAndTimeInterval object.
				''' </summary>
				''' <value>Comment for SpeedAndTimeInterval object.</value>
				''' <returns>Comment for SpeedAndTimeInterval object.</returns>
				Public Property Comment As String
					Get
						_Parent.CheckRefresh()
						Return _Comment
					End Get
					Set(value As String)
						' Me is passed so the API receives this interval together with the
						' tariff's _GUID. Nothing here checks the string, so Nothing or an empty
						' value is forwarded as is.
						If _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.Comment, value) Then
							_Parent.CheckRefresh()
							_Comment = value
						End If
					End Set
				End Property

				''' <summary>
				''' Get/set day of week for the billing speed interval.
				''' </summary>
				''' <value>Day of week.</value>
				''' <returns>Day of week.</returns>
				Public Property DayOfWeek As DayOfWeekType
					Get
						_Parent.CheckRefresh()
						Return _DayOfWeek
					End Get
					Set(value As DayOfWeekType)
						' The DayOfWeekType value is forwarded unchanged and stored only after the
						' API accepts it.
						If _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.DayOfWeek, value) Then
							_Parent.CheckRefresh()
							_DayOfWeek = value
						End If
					End Set
				End Property

				''' <summary>
				''' Remove the speed time interval with speed, start and end hour and day of week with are specified.
				''' </summary>
				''' <returns>Flag that indicates that setting is done succesfully.</returns>
				Public Function Remove() As Boolean
					' vbNullString fills the value slot, since a removal carries no new value. On
					' success the whole tariff is reloaded instead of one field being set, because
					' removal changes which intervals the tariff holds.
					If _Parent.API_Parent.SetSpeedAndTimeInterval2(_Parent._GUID, Me, SpeedAndTimeIntervalType.RemoveInterval, vbNullString) Then
						_Parent.API_Parent.RefreshMe(_Parent, False)
						Return True
					End If
					' A rejected removal triggers no refresh and leaves the cached data as it was.
					Return False
				End Function

				''' <summary>
				''' Copies each argument into its field without validation. The parent reference is
				''' what every property later uses for CheckRefresh and the API calls.
				''' </summary>
				Friend Sub New(Parent_ As Tariff, GUID_ As Long, StartHour_ As Integer,
							   EndHour_ As Integer, InputTrafficCost_ As Single, OutputTrafficCost_ As Single,
							   Correction_ As Single, Comment_ As String, Access_ As Boolean, Day_ As System.DayOfWeek)

					_Parent = Parent_
					_GUID = GUID_
					_InputTrafficCost = InputTrafficCost_
					_OutputTrafficCost = OutputTrafficCost_
					_Correction = Correction_
					_Comment = Comment_
					_StartHour = StartHour_
					_EndHour = EndHour_
					' CType between enums keeps the underlying number. For example,
					' System.DayOfWeek.Monday, which is 1, becomes the DayOfWeekType member whose
					' value is 1.
					_DayOfWeek = CType(Day_, DayOfWeekType)
				End Sub

			End Class

			''' <summary>
			''' Speed settings of one tariff. Unlike the interval classes, its setters call
			''' SetSpeedLimits2 with only the tariff's _GUID, a SpeedLimitsInfoParams member and the
			''' value, never an object.
			''' </summary>
			Public Class SpeedLimitsInfo
				Friend _Priority As Integer
				Friend _InputSpeedLimit As Long
				Friend _OutputSpeedLimit As Long
				Friend _Burst As Integer
				Friend _BurstLength As Integer
				Friend _UseTimeVaryingSpeedLimits As Boolean
				Friend _UseSpeedLimits As Boolean
				Friend _UseFakeSpeedLimits As Boolean
				Friend _HideTrafficLimits As Boolean
				Friend _InputFakeSpeedLimit As Long
				Friend _OutputFakeSpeedLimit As Long
				Friend _SimpleQueueKind As SimpleQueueKindType
				''' <summary>
				''' Starts as an empty list, but the constructor replaces it with the list it is
				''' given, so this instance holds that same list by reference.
				''' </summary>
				Friend _SpeedAndTimeIntervals As New List(Of SpeedAndTimeInterval)
				''' <summary>
				''' Every property reaches CheckRefresh and API_Parent through this reference, so it
				''' must be set (the constructor does so) before any property is used.
				''' </summary>
				Friend _Parent As Tariff

				''' <summary>
				''' One speed rule for an hour range on a day of the week. Its setters call
				''' SetSpeedAndTimeInterval3 and pass Me, so the API receives the interval object
				''' along with the tariff GUID and the field to change.
				''' </summary>
				Public Class SpeedAndTimeInterval

					''' <summary>
					''' The fields are Friend so other code in the assembly can fill them. _Access
					''' defaults to True and _Comment to an empty string until the constructor
					''' overwrites them.
					''' </summary>
					Friend _GUID As Long = 0
					Friend _StartHour As Integer = 0
					Friend _EndHour As Integer = 0
					Friend _InputSpeedLimit As Long
					Friend _OutputSpeedLimit As Long
					Friend _Priority As Integer
					Friend _Comment As String = ""
					Friend _Access As Boolean = True
					Friend _DayOfWeek As DayOfWeekType
					Friend _Parent As Tariff

					''' <summary>
					''' The only getter that skips CheckRefresh; it returns exactly what the
					''' constructor stored.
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
							' Nothing here checks that the start hour lies before EndHour or
							' within a day's range; whatever the API accepts is cached.
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.StartHour, value) Then
								_Parent.CheckRefresh()
								_StartHour = value
							End If
						End Set
					End Property

					Public Property EndHour As Integer
						Get
							_Parent.CheckRefresh()
							Return _EndHour
						End Get
						Set(value As Integer)
							' Start and end are set by separate API calls. If the second call
							' fails, the cache holds the new start hour alongside the old end
							' hour.
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.EndHour, value) Then
								_Parent.CheckRefresh()
								_EndHour = value
							End If
						End Set
					End Property

					Public Property InputSpeedLimit As Long
						Get
							_Parent.CheckRefresh()
							Return _InputSpeedLimit
						End Get
						Set(value As Long)
							' This per-interval limit is independent of the tariff-wide
							' InputSpeedLimit on SpeedLimitsInfo, which goes through
							' SetSpeedLimits2 instead.
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.InputSpeedLimit, value) Then
								_Parent.CheckRefresh()
								_InputSpeedLimit = value
							End If
						End Set
					End Property

					Public Property OutputSpeedLimit As Long
						Get
							_Parent.CheckRefresh()
							Return _OutputSpeedLimit
						End Get
						Set(value As Long)
							' The Long is sent as passed, with no unit conversion here.
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.OutputSpeedLimit, value) Then
								_Parent.CheckRefresh()
								_OutputSpeedLimit = value
							End If
						End Set
					End Property

					Public Property Priority As Integer
						Get
							_Parent.CheckRefresh()
							Return _Priority
						End Get
						Set(value As Integer)
							' No range check is made locally; the API decides which priorities are
							' acceptable.
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.Priority, value) Then
								_Parent.CheckRefresh()
								_Priority = value
							End If
						End Set
					End Property

					Public Property Comment As String
						Get
							_Parent.CheckRefresh()
							Return _Comment
						End Get
						Set(value As String)
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.Comment, value) Then
								_Parent.CheckRefresh()
								_Comment = value
							End If
						End Set
					End Property

					''' <summary>
					''' Access is True by default. A False is cached only after the API accepts it.
					''' </summary>
					Public Property Access As Boolean
						Get
							_Parent.CheckRefresh()
							Return _Access
						End Get
						Set(value As Boolean)
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.Access, value) Then
								_Parent.CheckRefresh()
								_Access = value
							End If
						End Set
					End Property

					Public Property DayOfWeek As DayOfWeekType
						Get
							_Parent.CheckRefresh()
							Return _DayOfWeek
						End Get
						Set(value As DayOfWeekType)
							' Stored only when SetSpeedAndTimeInterval3 returns True, like the
							' other interval fields.
							If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Me, SpeedAndTimeIntervalType.DayOfWeek, value) Then
								_Parent.CheckRefresh()
								_DayOfWeek = value

							End If
						End Set
					End Property

					''' <summary>
					''' Delegates to the parent tariff's
					''' Billing.SpeedLimits.RemoveSpeedAndTimeInterval, so single-interval removal
					''' always takes the path that refreshes the tariff, and returns that method's
					''' result.
					''' </summary>
					Public Function Remove() As Boolean
						Return _Parent.Billing.SpeedLimits.RemoveSpeedAndTimeInterval(Me)
					End Function

					''' <summary>
					''' All arguments are stored as given. Day_ is already a DayOfWeekType here,
					''' unlike the cost-interval constructor, which converts from System.DayOfWeek.
					''' </summary>
					Friend Sub New(Parent_ As Tariff, GUID_ As Long, StartHour_ As Integer,
								   EndHour_ As Integer, InputSpeedLimit_ As Long,
								   OutputSpeedLimit_ As Long, Priority_ As Integer, Comment_ As String, Access_ As Boolean, Day_ As DayOfWeekType)
						_Parent = Parent_
						_GUID = GUID_
						_InputSpeedLimit = InputSpeedLimit_
						_OutputSpeedLimit = OutputSpeedLimit_
						_Priority = Priority_
						_Comment = Comment_
						_StartHour = StartHour_
						_EndHour = EndHour_
						_Access = Access_
						_DayOfWeek = Day_
					End Sub

				End Class

				''' <summary>
				''' Get/set priority of tariff. Priority ranged from 1-127 whereas 1 is highest priority level. Value less then 1 (includes value 0 and negative values) mean "off" for priority mode on MikroTik side.
				''' </summary>
				''' <value>Priority of tariff.</value>
				''' <returns>Priority of tariff.</returns>
				Public Property Priority As Integer
					Get
						_Parent.CheckRefresh()
						Return _Priority
					End Get
					Set(value As Integer)
						' No range check happens here, so 0 or negative values go straight to
						' SetSpeedLimits2.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.Priority, value) Then
							_Parent.CheckRefresh()
							_Priority = value
						End If
					End Set
				End Property

				Public Property InputSpeedLimit As Long
					Get
						_Parent.CheckRefresh()
						Return _InputSpeedLimit
					End Get
					Set(value As Long)
						' This is the tariff-wide limit; intervals in SpeedAndTimeIntervals carry
						' their own limits through SetSpeedAndTimeInterval3.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.InputSpeedLimit, value) Then
							_Parent.CheckRefresh()
							_InputSpeedLimit = value
						End If
					End Set
				End Property

				Public Property OutputSpeedLimit As Long
					Get
						_Parent.CheckRefresh()
						Return _OutputSpeedLimit
					End Get
					Set(value As Long)
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.OutputSpeedLimit, value) Then
							_Parent.CheckRefresh()
							_OutputSpeedLimit = value
						End If
					End Set
				End Property

				Public Property Burst As Integer
					Get
						_Parent.CheckRefresh()
						Return _Burst
					End Get
					Set(value As Integer)
						' Burst and BurstLength are separate calls, so each one is accepted or
						' rejected on its own.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.Burst, value) Then
							_Parent.CheckRefresh()
							_Burst = value
						End If
					End Set
				End Property

				Public Property BurstLength As Integer
					Get
						_Parent.CheckRefresh()
						Return _BurstLength
					End Get
					Set(value As Integer)
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.BurstLength, value) Then
							_Parent.CheckRefresh()
							_BurstLength = value
						End If
					End Set
				End Property

				Public Property UseTimeVaryingSpeedLimits As Boolean
					Get
						_Parent.CheckRefresh()
						Return _UseTimeVaryingSpeedLimits
					End Get
					Set(value As Boolean)
						' The enum member is named UseTimeVaryingSpeed, while the property and
						' cached field carry the longer name.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.UseTimeVaryingSpeed, value) Then
							_Parent.CheckRefresh()
							_UseTimeVaryingSpeedLimits = value
						End If
					End Set
				End Property

				Public Property UseSpeedLimits As Boolean
					Get
						_Parent.CheckRefresh()
						Return _UseSpeedLimits
					End Get
					Set(value As Boolean)
						' This only sends and caches the flag; the limit values stay cached
						' whatever it holds.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.UseSpeedLimits, value) Then
							_Parent.CheckRefresh()
							_UseSpeedLimits = value
						End If
					End Set
				End Property

				Public Property UseFakeSpeedLimits As Boolean
					Get
						_Parent.CheckRefresh()
						Return _UseFakeSpeedLimits
					End Get
					Set(value As Boolean)
						' Sent under SpeedLimitsInfoParams.UseFakeLimits.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.UseFakeLimits, value) Then
							_Parent.CheckRefresh()
							_UseFakeSpeedLimits = value
						End If
					End Set
				End Property

				Public Property HideTrafficLimits As Boolean
					Get
						_Parent.CheckRefresh()
						Return _HideTrafficLimits
					End Get
					Set(value As Boolean)
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.HideTrafficLimits, value) Then
							_Parent.CheckRefresh()
							_HideTrafficLimits = value
						End If
					End Set
				End Property

				Public Property InputFakeSpeedLimit As Long
					Get
						_Parent.CheckRefresh()
						Return _InputFakeSpeedLimit
					End Get
					Set(value As Long)
						' The input fake limit is sent as FakeTopRx and the output one as
						' FakeTopTx, matching the constructor's FakeTopRx_ and FakeTopTx_
						' arguments.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.FakeTopRx, value) Then
							_Parent.CheckRefresh()
							_InputFakeSpeedLimit = value
						End If
					End Set
				End Property

				Public Property OutputFakeSpeedLimit As Long
					Get
						_Parent.CheckRefresh()
						Return _OutputFakeSpeedLimit
					End Get
					Set(value As Long)
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.FakeTopTx, value) Then
							_Parent.CheckRefresh()
							_OutputFakeSpeedLimit = value
						End If
					End Set
				End Property

				Public Property SimpleQueueKind As SimpleQueueKindType
					Get
						_Parent.CheckRefresh()
						Return _SimpleQueueKind
					End Get
					Set(value As SimpleQueueKindType)
						' The enum is sent as its Integer value via CInt, while the cached field
						' keeps the enum type.
						If _Parent.API_Parent.SetSpeedLimits2(_Parent._GUID, SpeedLimitsInfoParams.SimpleQueueKind, CInt(value)) Then
							_Parent.CheckRefresh()
							_SimpleQueueKind = value
						End If
					End Set
				End Property

				''' <summary>
				''' Get collection of SpeedAndTimeInterval objects. Use them to change speed depending from day and time. This property returns read only object.
				''' To change SpeedAndTimeIntervals, you need to use API.Tariff.BillingInfo.SpeedLimits.AddSpeedAndTimeInterval and
				''' API.Tariff.BillingInfo.SpeedLimits.RemoveSpeedAndTimeInterval methods.
				''' </summary>
				''' <value>Read only object containing SpeedAndTimeIntervals.</value>
				''' <returns>Read only object containing SpeedAndTimeIntervals.</returns>
				Public ReadOnly Property SpeedAndTimeIntervals As ReadOnlyCollection(Of SpeedAndTimeInterval)
					Get
						_Parent.CheckRefresh()
						' AsReadOnly wraps the current list without copying it. Callers cannot add
						' or remove through the wrapper, but the interval objects inside are the
						' live ones, so their setters still write through the API.
						Return _SpeedAndTimeIntervals.AsReadOnly
					End Get
				End Property

				''' <summary>
				''' Add new SpeedAndTimeInterval to tariff.
				''' </summary>
				''' <param name="StartHour_">Start hour of time-interval.</param>
				''' <param name="EndHour_">End hour of time-interval.</param>
				''' <param name="InputSpeedLimit_">Input speed limit that must be applied in time-interval.</param>
				''' <param name="OutputSpeedLimit_">Output speed limit that must be applied in time-interval.</param>
				''' <param name="Priority_">Priority limit that must be applied in time-interval.</param>
				''' <param name="Comment_">Comment for time interval.</param>
				''' <param name="Access_">Access for time interval.</param>
				''' <param name="Day_">Day of week.</param>
				''' <returns>Return True when time interval successfully added, else false.</returns>
				Public Function AddSpeedAndTimeInterval(StartHour_ As Integer, EndHour_ As Integer,
														InputSpeedLimit_ As Long, OutputSpeedLimit_ As Long, Priority_ As Integer, Comment_ As String, Access_ As Boolean, Day_ As Integer) As Boolean
					' Nothing is passed for the interval because none exists yet. The eight values
					' travel by position in an Object array (start hour, end hour, input limit,
					' output limit, priority, comment, access, day), so reordering them changes
					' their meaning. Day_ is a plain Integer here, not DayOfWeekType.
					If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, Nothing, SpeedAndTimeIntervalType.AddInterval, New Object() {StartHour_, EndHour_, InputSpeedLimit_, OutputSpeedLimit_, Priority_, Comment_, Access_, Day_}) Then
						' Nothing is added to _SpeedAndTimeIntervals locally; the new interval
						' only appears once RefreshMe has reloaded the tariff.
						_Parent.API_Parent.RefreshMe(_Parent, False)
						Return True
					End If
					Return False
				End Function

				''' <summary>
				''' Friend, so outside code removes an interval through SpeedAndTimeInterval.Remove.
				''' Nothing fills the value slot because a removal needs only the interval object.
				''' </summary>
				Friend Function RemoveSpeedAndTimeInterval(SpeedAndTimeInterval As SpeedAndTimeInterval) As Boolean
					If _Parent.API_Parent.SetSpeedAndTimeInterval3(_Parent._GUID, SpeedAndTimeInterval, SpeedAndTimeIntervalType.RemoveInterval, Nothing) Then
						_Parent.API_Parent.RefreshMe(_Parent, False)
						Return True
					End If
					Return False
				End Function

				''' <summary>
				''' FakeTopRx_ and FakeTopTx_ fill _InputFakeSpeedLimit and _OutputFakeSpeedLimit.
				''' _HideTrafficLimits is not an argument, so it keeps the Boolean default of False
				''' until it is set elsewhere.
				''' </summary>
				Friend Sub New(Parent_ As Tariff, InputSpeedLimit_ As Long,
							   OutputSpeedLimit_ As Long, Burst_ As Integer, BurstLength_ As Integer,
							   SpeedAndTimeInterval_ As List(Of SpeedAndTimeInterval),
							   UseTimeVaryingSpeedLimits_ As Boolean, Priority_ As Integer, UseSpeedLimits_ As Boolean,
							   UseFakeSpeedLimits_ As Boolean, FakeTopRx_ As Long, FakeTopTx_ As Long,
							   SimpleQueueKind_ As SimpleQueueKindType)
					_InputSpeedLimit = InputSpeedLimit_
					_OutputSpeedLimit = OutputSpeedLimit_
					_Burst = Burst_
					_BurstLength = BurstLength_
					_Parent = Parent_
					' Stores the caller's list itself, not a copy.
					_SpeedAndTimeIntervals = SpeedAndTimeInterval_
					_UseTimeVaryingSpeedLimits = UseTimeVaryingSpeedLimits_
					_Priority = Priority_
					_UseSpeedLimits = UseSpeedLimits_
					_UseFakeSpeedLimits = UseFakeSpeedLimits_
					_InputFakeSpeedLimit = FakeTopRx_
					_OutputFakeSpeedLimit = FakeTopTx_
					_SimpleQueueKind = SimpleQueueKind_
				End Sub

			End Class

			''' <summary>
			''' Monthly traffic limit settings. Its setters call SetTrafficLimitInfoForTariff with
			''' TrafficLimitsType.MonthLimits and pass the Tariff object itself rather than its
			''' GUID. The fields are Private, so only the constructor and these setters change them.
			''' </summary>
			Public Class MonthLimitsInfo
				Private _MaxMonthTraffic As Decimal
				Private _StepInputSpeed As Long
				Private _StepOutputSpeed As Long
				''' <summary>
				''' The defaults of 0 and 8 matter only until the constructor runs, which overwrites
				''' both.
				''' </summary>
				Private _StepPriority As Single = 0
				Private _MinInputLimit As Long
				Private _MinOutputLimit As Long
				Private _MinPriority As Single = 8
				Private _ResetTrafficOn1stDayInMonth As Boolean = False
				Private _BlockOnZero As Boolean = False
				Private Parent As Tariff

				Public Property MaxMonthTraffic As Decimal
					Get
						Parent.CheckRefresh()
						Return _MaxMonthTraffic
					End Get
					Set(value As Decimal)
						' MaxPeriodTraffic is also used by the day limits; the TrafficLimitsType
						' argument is what keeps the month and day values apart.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MaxPeriodTraffic, value) Then
							Parent.CheckRefresh()
							_MaxMonthTraffic = value
						End If
					End Set
				End Property

				Public Property StepInputSpeed As Long
					Get
						Parent.CheckRefresh()
						Return _StepInputSpeed
					End Get
					Set(value As Long)
						' The step speeds are sent as Long values without conversion.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.StepInputSpeed, value) Then
							Parent.CheckRefresh()
							_StepInputSpeed = value
						End If
					End Set
				End Property

				Public Property StepOutputSpeed As Long
					Get
						Parent.CheckRefresh()
						Return _StepOutputSpeed
					End Get
					Set(value As Long)
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.StepOutputSpeed, value) Then
							Parent.CheckRefresh()
							_StepOutputSpeed = value
						End If
					End Set
				End Property

				''' <summary>
				''' Get/set step priority of tariff. Can be set only for right bound. Step of 1 mean 1%. Setting step as 0 mean OFF. Can't be negative.
				''' </summary>
				''' <value>Step for input priority</value>
				''' <returns>Step for input priority.</returns>
				Public Property StepPriority As Single
					Get
						Parent.CheckRefresh()
						Return _StepPriority
					End Get
					Set(value As Single)
						' No check here enforces the non-negative rule stated above; the value
						' goes to the API unchanged.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.StepPriority, value) Then
							Parent.CheckRefresh()
							_StepPriority = value
						End If
					End Set
				End Property

				''' <summary>
				''' Exposed as Single but cached as Long, so the getter widens the stored Long to
				''' Single.
				''' </summary>
				Public Property MinInputLimit As Single
					Get
						Parent.CheckRefresh()
						Return _MinInputLimit
					End Get
					Set(value As Single)
						' The Single is sent unchanged, then stored through CLng, which rounds to
						' the nearest whole number with ties to even: 2.5 is cached as 2 and 3.5
						' as 4. A value outside the Long range makes CLng throw after the API has
						' already returned True.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MinInputLimit, value) Then
							Parent.CheckRefresh()
							_MinInputLimit = CLng(value)
						End If
					End Set
				End Property

				Public Property MinOutputLimit As Single
					Get
						Parent.CheckRefresh()
						Return _MinOutputLimit
					End Get
					Set(value As Single)
						' Same handling as MinInputLimit: 1000.6 is sent as is but cached as 1001.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MinOutputLimit, value) Then
							Parent.CheckRefresh()
							_MinOutputLimit = CLng(value)
						End If
					End Set
				End Property

				''' <summary>
				''' Get/set min priority of tariff. Minimal value is 1, can't be less than one. Value greater than 8 mean OFF - unlimited.
				''' </summary>
				''' <value>Min priority of tariff.</value>
				''' <returns>Min priority of tariff.</returns>
				Public Property MinPriority As Single
					Get
						Parent.CheckRefresh()
						Return _MinPriority
					End Get
					Set(value As Single)
						' Kept as Single from end to end, so no rounding happens here, unlike the
						' Min limits above.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MinPriority, value) Then
							Parent.CheckRefresh()
							_MinPriority = value
						End If
					End Set
				End Property

				''' <summary>
				''' Automatic reset traffic on first day in month. New day starts on the midnight, so value True mean that traffic automatically reset on midnight between last day previous month and first day current month.
				''' </summary>
				''' <value>True: traffic will be automatically reset on 1st day in the month, false: do not reset.</value>
				''' <returns>True when traffic will be automatically reset on 1st day in the month.</returns>
				Public Property ResetTrafficOn1stDayInMonth As Boolean
					Get
						Parent.CheckRefresh()
						Return _ResetTrafficOn1stDayInMonth
					End Get
					Set(value As Boolean)
						' Only the setting is sent and cached; no reset is performed by this
						' class.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.ResetTrafficOn1stDayInMonth, value) Then
							Parent.CheckRefresh()
							_ResetTrafficOn1stDayInMonth = value
						End If
					End Set
				End Property

				Public Property BlockOnZero As Boolean
					Get
						Parent.CheckRefresh()
						Return _BlockOnZero
					End Get
					Set(value As Boolean)
						' The flag is only sent and stored; nothing in this class acts on it.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.BlockOnZero, value) Then
							Parent.CheckRefresh()
							_BlockOnZero = value
						End If
					End Set
				End Property

				''' <summary>
				''' Parent_ is the second argument, after MaxMonthTraffic_, and BlockOnZero_ comes
				''' before ResetTrafficOn1stDayInMonth_, unlike the field order, so positional
				''' callers must follow this parameter list.
				''' </summary>
				Friend Sub New(MaxMonthTraffic_ As Decimal, Parent_ As Tariff, StepInputSpeed_ As Long, StepOutputSpeed_ As Long,
							   StepPriority_ As Single, MinInputLimit_ As Long, MinOutputLimit_ As Long, MinPriority_ As Single, BlockOnZero_ As Boolean, ResetTrafficOn1stDayInMonth_ As Boolean)

					_MaxMonthTraffic = MaxMonthTraffic_
					_StepInputSpeed = StepInputSpeed_
					_StepOutputSpeed = StepOutputSpeed_
					_StepPriority = StepPriority_
					_MinInputLimit = MinInputLimit_
					_MinOutputLimit = MinOutputLimit_
					_MinPriority = MinPriority_
					_BlockOnZero = BlockOnZero_
					_ResetTrafficOn1stDayInMonth = ResetTrafficOn1stDayInMonth_
					Parent = Parent_
				End Sub
			End Class

			Partial Public Class DayLimitsInfo

				Public Property MaxDayTraffic As Decimal
					Get
						Parent.CheckRefresh()
						Return _MaxDayTraffic
					End Get
					Set(value As Decimal)
						' Mirrors MaxMonthTraffic but passes TrafficLimitsType.DayLimits, so the
						' same MaxPeriodTraffic member updates the daily limit instead.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MaxPeriodTraffic, value) Then
							Parent.CheckRefresh()
							_MaxDayTraffic = value
						End If
					End Set
				End Property

				Public Property StepInputSpeed As Long
					Get
						Parent.CheckRefresh()
						Return _StepInputSpeed
					End Get
					Set(value As Long)
						' Day step speeds follow the same accept-then-cache pattern as the month
						' ones, each in its own API call.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.StepInputSpeed, value) Then
							Parent.CheckRefresh()
							_StepInputSpeed = value
						End If
					End Set
				End Property

				Public Property StepOutputSpeed As Long
					Get
						Parent.CheckRefresh()
						Return _StepOutputSpeed
					End Get
					Set(value As Long)
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.StepOutputSpeed, value) Then
							Parent.CheckRefresh()
							_StepOutputSpeed = value
						End If
					End Set
				End Property

				''' <summary>
				''' Get/set step priority of tariff. Can be set only for right bound. Step of 1 mean 1%. Setting step as 0 mean OFF. Can't be negative.
				''' </summary>
				''' <value>Step for input priority</value>
				''' <returns>Step for input priority.</returns>
				Public Property StepPriority As Single
					Get
						Parent.CheckRefresh()
						Return _StepPriority
					End Get
					Set(value As Single)
						' As with the month limits, a negative step is not rejected here; the API
						' decides.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.StepPriority, value) Then
							Parent.CheckRefresh()
							_StepPriority = value
						End If
					End Set
				End Property

				Public Property MinInputLimit As Single
					Get
						Parent.CheckRefresh()
						Return _MinInputLimit
					End Get
					Set(value As Single)
						' The same Single-in, Long-cached conversion as the month limits applies:
						' 7.5 is sent as 7.5 and cached as 8 by CLng's ties-to-even rounding.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MinInputLimit, value) Then
							Parent.CheckRefresh()
							_MinInputLimit = CLng(value)
						End If
					End Set
				End Property

				Public Property MinOutputLimit As Single
					Get
						Parent.CheckRefresh()
						Return _MinOutputLimit
					End Get
					Set(value As Single)
						' CLng rounding applies here as well: 10.5 is cached as 10.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MinOutputLimit, value) Then
							Parent.CheckRefresh()
							_MinOutputLimit = CLng(value)
						End If
					End Set
				End Property

				''' <summary>
				''' Get/set min priority of tariff. Minimal value is 1, can't be less than one. Value greater than 8 mean OFF - unlimited.
				''' </summary>
				''' <value>Min priority of tariff.</value>
				''' <returns>Min priority of tariff.</returns>
				Public Property MinPriority As Single
					Get
						Parent.CheckRefresh()
						Return _MinPriority
					End Get
					Set(value As Single)
						' Stored as Single without rounding, matching the month MinPriority.
						If Parent.API_Parent.SetTrafficLimitInfoForTariff(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MinPriority, value) Then
							Parent.CheckRefresh()
							_MinPriority = value
						End If
					End Set
				End Property

			End Class

		End Class

	End Class

End Class
