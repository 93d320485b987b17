' Wraps one client's billing details (connected services, scheduled payments, monthly and daily
' traffic limits) and its status, keeping a cached copy of each value in a private field. Every
' getter calls Parent.CheckRefresh() before returning its field. Every setter first sends the new
' value through a method on Parent.API_Parent and changes the cached field only when that call
' returns True, calling CheckRefresh before the store. Traffic counters are not cached here: they
' are summed over Parent.Authorize.Accounts and reset by one SetTraffic call per account, followed
' by RefreshMe only when every call succeeded. StatusInfo derives a block limit from the billing
' credit settings and wraps disconnect and balancing-reset calls.
Imports System.Collections.ObjectModel

Partial Public Class API

	Partial Public Class Client

		Partial Public Class BillingInfo

			Partial Public Class ConnectedServiceInfo
				''' <summary>
				''' Both dates start at Now only until the constructor, which always overwrites them
				''' with the values it is given.
				''' </summary>
				Private _StartDate As Date = Now
				Private _LastFeeDate As Date = Now
				''' <summary>
				''' Starts as an empty string, and the constructor replaces it. The ServiceName
				''' getter only looks the name up when this field is Nothing, so a lookup happens
				''' only if the constructor was passed Nothing.
				''' </summary>
				Private _ServiceName As String = ""
				''' <summary>
				''' The setter writes through SetServiceHandlerData, keyed by the owning client's
				''' _GUID and this service's _DstGUID. If that call returns False, the cached value
				''' stays as it was and no error is raised, so callers must read the property back
				''' to learn whether the change took effect.
				''' </summary>
				Public Property PersonalFeeAutoDisable() As Boolean
					Get
						Parent.CheckRefresh()
						Return _PersonalFeeAutoDisable
					End Get
					Set(ByVal value As Boolean)
						' The setting kind is chosen by the ServiceHandlerDataInfo member, so this
						' pattern repeats in the two properties below with only the selector
						' changing.
						Dim Result As Boolean = Parent.API_Parent.SetServiceHandlerData(Parent._GUID, _DstGUID, ServiceHandlerDataInfo.PersonalFeeAutoDisable, value)
						If Result Then
							Parent.CheckRefresh()
							_PersonalFeeAutoDisable = value
						End If
					End Set
				End Property
				''' <summary>
				''' Same write-through pattern as PersonalFeeAutoDisable, but with a Date value and
				''' the PersonalFeeAutoDisableDate selector.
				''' </summary>
				Public Property PersonalFeeAutoDisableDate() As Date
					Get
						Parent.CheckRefresh()
						Return _PersonalFeeAutoDisableDate
					End Get
					Set(ByVal value As Date)
						Dim Result As Boolean = Parent.API_Parent.SetServiceHandlerData(Parent._GUID, _DstGUID, ServiceHandlerDataInfo.PersonalFeeAutoDisableDate, value)
						If Result Then
							Parent.CheckRefresh()
							_PersonalFeeAutoDisableDate = value
						End If
					End Set
				End Property
				''' <summary>
				''' Same write-through pattern, using the PersonalFeeDisableAtTariffChanged
				''' selector.
				''' </summary>
				Public Property PersonalFeeDisableAtTariffChanged() As Boolean
					Get
						Parent.CheckRefresh()
						Return _PersonalFeeDisableAtTariffChanged
					End Get
					Set(ByVal value As Boolean)
						Dim Result As Boolean = Parent.API_Parent.SetServiceHandlerData(Parent._GUID, _DstGUID, ServiceHandlerDataInfo.PersonalFeeDisableAtTariffChanged, value)
						If Result Then
							Parent.CheckRefresh()
							_PersonalFeeDisableAtTariffChanged = value
						End If
					End Set
				End Property
				''' <summary>
				''' There is no setter, and nothing here changes _PaysCount after construction, so
				''' it holds whatever count the constructor received.
				''' </summary>
				Public ReadOnly Property PaysCount() As Long
					Get
						Parent.CheckRefresh()
						Return _PaysCount
					End Get
				End Property
				''' <summary>
				''' The name is resolved lazily from the service list by _DstGUID. If no service
				''' matches, the field is set to an empty string rather than left as Nothing, so
				''' later reads return the empty string without searching again.
				''' </summary>
				Private ReadOnly Property ServiceName() As String
					Get
						Parent.CheckRefresh()
						If IsNothing(_ServiceName) Then
							' Despite its name, FindServiceIndexFromGUID is used here as returning
							' a Service object, and Nothing means no match.
							Dim srv As Service = Parent.API_Parent.FindServiceIndexFromGUID(_DstGUID)
							If Not IsNothing(srv) Then
								_ServiceName = srv.Name
							Else
								_ServiceName = ""
							End If
						End If
						Return _ServiceName
					End Get
				End Property
				''' <summary>
				''' Removal is delegated to the owning client's Billing object with this instance as
				''' the argument, and its Boolean result is passed back unchanged.
				''' </summary>
				Public Function Remove() As Boolean
					Return Parent.Billing.RemoveService(Me)
				End Function
				''' <summary>
				''' Every member dereferences Parent, so Parent_ must be a real Client for the
				''' object to be usable.
				''' </summary>
				Friend Sub New(ByVal DstGUID_ As Long, ByVal ServiceName_ As String, ByVal LastFeeDate_ As Date, ByVal PaysCount_ As Long, ByVal StartDate_ As Date, ByVal Parent_ As Client)
					_DstGUID = DstGUID_
					_LastFeeDate = LastFeeDate_
					_PaysCount = PaysCount_
					_ServiceName = ServiceName_
					_StartDate = StartDate_
					Parent = Parent_
				End Sub
			End Class

			''' <summary>
			''' Represents one scheduled payment of a client, identified by _GUID. Each setter sends
			''' one field to SetScheduledPayingParam, keyed by client GUID and payment GUID with a
			''' ScheduledPayingType selector, and updates the cached field only on success.
			''' </summary>
			Public Class ScheduledPayingInfo
				Private _PayDate As Date
				Private _PaySize As Single = 0
				Private _Comment As String = ""
				Private _PeriodType As ScheduledPayingPeriodType = ScheduledPayingPeriodType.Once
				''' <summary>
				''' These two are Friend rather than Private, so code elsewhere in the assembly can
				''' set them directly. _GUID is the key that every setter and Remove depend on, and
				''' it defaults to 0 until assigned.
				''' </summary>
				Friend _Parent As Client
				Friend _GUID As Integer = 0
				Public Property PayDate() As Date
					Get
						_Parent.CheckRefresh()
						Return _PayDate
					End Get
					Set(ByVal Value As Date)
						' Both the client's _GUID and this payment's _GUID are passed, because the
						' payment GUID is only meaningful within its client.
						Dim Result As Boolean = _Parent.API_Parent.SetScheduledPayingParam(_Parent._GUID, _GUID, ScheduledPayingType.PayDate, Value)
						If Result Then
							_Parent.CheckRefresh()
							_PayDate = Value
						End If
					End Set
				End Property
				Public Property PaySize() As Single
					Get
						_Parent.CheckRefresh()
						Return _PaySize
					End Get
					Set(ByVal Value As Single)
						Dim Result As Boolean = _Parent.API_Parent.SetScheduledPayingParam(_Parent._GUID, _GUID, ScheduledPayingType.PaySize, Value)
						If Result Then
							_Parent.CheckRefresh()
							_PaySize = Value
						End If
					End Set
				End Property
				Public Property Comment() As String
					Get
						_Parent.CheckRefresh()
						Return _Comment
					End Get
					Set(ByVal Value As String)
						Dim Result As Boolean = _Parent.API_Parent.SetScheduledPayingParam(_Parent._GUID, _GUID, ScheduledPayingType.Comment, Value)
						If Result Then
							_Parent.CheckRefresh()
							_Comment = Value
						End If
					End Set
				End Property
				Public Property PeriodType() As ScheduledPayingPeriodType
					Get
						_Parent.CheckRefresh()
						Return _PeriodType
					End Get
					Set(ByVal Value As ScheduledPayingPeriodType)
						' PeriodType is sent under the ScheduledPayingType.Period selector, not
						' one named PeriodType.
						Dim Result As Boolean = _Parent.API_Parent.SetScheduledPayingParam(_Parent._GUID, _GUID, ScheduledPayingType.Period, Value)
						If Result Then
							_Parent.CheckRefresh()
							_PeriodType = Value
						End If
					End Set
				End Property
				''' <summary>
				''' GUID has no setter. It still calls CheckRefresh like the other getters, although
				''' only the constructor or Friend code changes _GUID.
				''' </summary>
				Public ReadOnly Property GUID() As Integer
					Get
						_Parent.CheckRefresh()
						Return _GUID
					End Get
				End Property
				''' <summary>
				''' The owning client's Billing object performs the removal, and its result is
				''' returned as is.
				''' </summary>
				Public Function Remove() As Boolean
					Return _Parent.Billing.RemoveScheduledPaying(Me)
				End Function
				Friend Sub New(ByVal PayDate_ As Date, ByVal PaySize_ As Single, ByVal Comment_ As String, ByVal Parent_ As Client, ByVal GUID_ As Integer, ByVal PeriodType_ As ScheduledPayingPeriodType)
					_PayDate = PayDate_
					_PaySize = PaySize_
					_Comment = Comment_
					_Parent = Parent_
					_GUID = GUID_
					_PeriodType = PeriodType_
				End Sub
			End Class

			''' <summary>
			''' Holds the monthly traffic-limit settings. Each setter passes the whole Parent
			''' client, TrafficLimitsType.MonthLimits and a TrafficLimitsSetDataInfo selector to
			''' SetTrafficLimitInfoForUser. The current-month counters are computed from the
			''' client's accounts instead of being stored here.
			''' </summary>
			Public Class MonthLimitsInfo
				Private _MaxMonthTraffic As Decimal
				Private _StepInputSpeed As Long
				Private _StepOutputSpeed As Long
				''' <summary>
				''' The defaults of 0 for _StepPriority and 8 for _MinPriority apply only before
				''' construction, because the constructor assigns every field.
				''' </summary>
				Private _StepPriority As Single = 0
				Private _MinInputLimit As Long
				Private _MinOutputLimit As Long
				Private _MinPriority As Single = 8
				Private _ResetTrafficOn1stDayInMonth As Boolean = False
				Private _BlockOnZero As Boolean = False
				Private Parent As Client
				''' <summary>
				''' There is no setter, so this flag reflects only the value given to the
				''' constructor.
				''' </summary>
				Private _TrafLimActive As Boolean
				Public Property MaxMonthTraffic() As Decimal
					Get
						Parent.CheckRefresh()
						Return _MaxMonthTraffic
					End Get
					Set(ByVal Value As Decimal)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MaxPeriodTraffic, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MaxMonthTraffic = Value
                        End If
                    End Set
                End Property
				''' <summary>
				''' The getter sums CurMonthTraffic over every account of the client. For example,
				''' two accounts holding 100 and 250 give 350, and a client with no accounts gives
				''' 0.
				''' </summary>
				Public Property CurMonthTrafficIncoming() As Decimal
					Get
						Parent.CheckRefresh()
						Dim Result As Decimal
						Result = 0
						If Not IsNothing(Parent) Then
							For Each A As Client.AutorizeInfo.AccountsInfo In Parent.Authorize.Accounts
								Result += A.CurMonthTraffic
							Next
						End If
						Return Result
					End Get
					Set(ByVal Value As Decimal)
                        ' One SetTraffic call is made per account index, from the last index down
                        ' to 0, each with the same Value. Result is the negation of SetTraffic, so
                        ' True here means that call failed. For each successful index the cached
                        ' account counter is set to 0, whatever Value was. RefreshMe runs only if
                        ' no call failed. With three accounts where index 1 fails, indices 2 and 0
                        ' are zeroed locally and no refresh happens. With no accounts the loop is
                        ' skipped and RefreshMe still runs.
                        Dim Result_All As Boolean = True
                        For I As Integer = Parent.Authorize.Accounts.Count - 1 To 0 Step -1
                            Dim Result As Boolean = Not Parent.API_Parent.SetTraffic(Parent.GUID, TrafficType.MonthIncoming, I, Value)
                            If Result Then
                                Result_All = False
                            Else
                                Parent.Authorize.Accounts(I)._CurMonthTraffic = 0
                            End If
                        Next
                        If Result_All Then
                            Parent.API_Parent.RefreshMe(Parent)
                        End If
                    End Set
                End Property
				''' <summary>
				''' Mirrors CurMonthTrafficIncoming but sums CurMonthTrafficOut.
				''' </summary>
				Public Property CurMonthTrafficOutgoing() As Decimal
					Get
						Parent.CheckRefresh()
						Dim Result As Decimal
						Result = 0
						If Not IsNothing(Parent) Then
							For Each A As Client.AutorizeInfo.AccountsInfo In Parent.Authorize.Accounts
								Result += A.CurMonthTrafficOut
							Next
						End If
						Return Result
					End Get
					Set(ByVal Value As Decimal)
                        ' Same per-account reset as the incoming setter, using
                        ' TrafficType.MonthOutgoing and zeroing _CurMonthTrafficOut on each
                        ' success.
                        Dim Result_All As Boolean = True
                        For I As Integer = Parent.Authorize.Accounts.Count - 1 To 0 Step -1
                            Dim Result As Boolean = Not Parent.API_Parent.SetTraffic(Parent.GUID, TrafficType.MonthOutgoing, I, Value)
                            If Result Then
                                Result_All = False
                            Else
                                Parent.Authorize.Accounts(I)._CurMonthTrafficOut = 0
                            End If
                        Next
                        If Result_All Then
                            Parent.API_Parent.RefreshMe(Parent)
                        End If
                    End Set
                End Property
				Public Property StepInputSpeed() As Long
					Get
						Parent.CheckRefresh()
						Return _StepInputSpeed
					End Get
					Set(ByVal Value As Long)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.StepInputSpeed, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _StepInputSpeed = Value
                        End If
                    End Set
                End Property
				Public Property StepOutputSpeed() As Long
					Get
						Parent.CheckRefresh()
						Return _StepOutputSpeed
					End Get
					Set(ByVal Value As Long)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.StepOutputSpeed, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _StepOutputSpeed = Value
                        End If
                    End Set
                End Property
				Public Property StepPriority() As Single
					Get
						Parent.CheckRefresh()
						Return _StepPriority
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.StepPriority, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _StepPriority = Value
                        End If
                    End Set
                End Property
				''' <summary>
				''' The property is typed Single, while the field is Long. The getter widens the
				''' stored Long. The setter sends the Single unchanged but caches CLng(Value), which
				''' rounds to the nearest whole number with ties to even. For example, 1500.6 is
				''' cached as 1501, and 2.5 is cached as 2.
				''' </summary>
				Public Property MinInputLimit() As Single
					Get
						Parent.CheckRefresh()
						Return _MinInputLimit
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MinInputLimit, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MinInputLimit = CLng(Value)
                        End If
                    End Set
                End Property
				''' <summary>
				''' Same Single-to-Long handling as MinInputLimit, using the MinOutputLimit
				''' selector.
				''' </summary>
				Public Property MinOutputLimit() As Single
					Get
						Parent.CheckRefresh()
						Return _MinOutputLimit
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MinOutputLimit, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MinOutputLimit = CLng(Value)
                        End If
                    End Set
                End Property
				Public Property MinPriority() As Single
					Get
						Parent.CheckRefresh()
						Return _MinPriority
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.MinPriority, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MinPriority = Value
                        End If
                    End Set
                End Property
				Public Property ResetTrafficOn1stDayInMonth() As Boolean
					Get
						Parent.CheckRefresh()
						Return _ResetTrafficOn1stDayInMonth
					End Get
					Set(ByVal Value As Boolean)
						Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.ResetTrafficOn1stDayInMonth, Value)
						If Result Then
							Parent.CheckRefresh()
							_ResetTrafficOn1stDayInMonth = Value
						End If
					End Set
				End Property
				Public Property BlockOnZero() As Boolean
					Get
						Parent.CheckRefresh()
						Return _BlockOnZero
					End Get
					Set(ByVal Value As Boolean)
						Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.BlockOnZero, Value)
						If Result Then
							Parent.CheckRefresh()
							_BlockOnZero = Value
						End If
					End Set
				End Property
				Public ReadOnly Property TrafLimActive() As Boolean
					Get
						Parent.CheckRefresh()
						Return _TrafLimActive
					End Get
				End Property
				''' <summary>
				''' Until the constructor runs, this holds the default Date value.
				''' </summary>
				Private _CurMonthStart As Date = Nothing
				Public Property CurMonthStart() As Date
					Get
						Parent.CheckRefresh()
						Return _CurMonthStart
					End Get
					Set(ByVal Value As Date)
                        ' The date is converted with DateToBinary before sending, while the cached
                        ' field keeps the original Date value.
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.MonthLimits, TrafficLimitsSetDataInfo.CurPeriodStart, DateToBinary(Value))
                        If Result Then
                            Parent.CheckRefresh()
                            _CurMonthStart = Value
                        End If
                    End Set
                End Property
				''' <summary>
				''' Every limit value and Parent come from the caller, and none of them is validated
				''' here.
				''' </summary>
				Friend Sub New(ByVal MaxMonthTraffic_ As Decimal, ByVal Parent_ As Client, ByVal StepInputSpeed_ As Long, ByVal StepOutputSpeed_ As Long, ByVal StepPriority_ As Single, ByVal MinInputLimit_ As Long, ByVal MinOutputLimit_ As Long, ByVal MinPriority_ As Single, ByVal BlockOnZero_ As Boolean, ByVal TrafLimActive_ As Boolean, ByVal ResetTrafficOn1stDayInMonth_ As Boolean, ByVal CurMonthStart_ As Date)
					_MaxMonthTraffic = MaxMonthTraffic_
					_StepInputSpeed = StepInputSpeed_
					_StepOutputSpeed = StepOutputSpeed_
					_StepPriority = StepPriority_
					_MinInputLimit = MinInputLimit_
					_MinOutputLimit = MinOutputLimit_
					_MinPriority = MinPriority_
					_BlockOnZero = BlockOnZero_
					_TrafLimActive = TrafLimActive_
					_ResetTrafficOn1stDayInMonth = ResetTrafficOn1stDayInMonth_
					_CurMonthStart = CurMonthStart_
					Parent = Parent_
				End Sub
			End Class

			''' <summary>
			''' The daily counterpart of MonthLimitsInfo, using TrafficLimitsType.DayLimits with the
			''' same selectors. _MaxDayTraffic, _StepInputSpeed and _StepOutputSpeed are Friend, so
			''' other code in the assembly can update them without going through the setters.
			''' </summary>
			Public Class DayLimitsInfo
				Friend _MaxDayTraffic As Decimal
				Private Parent As Client
				Public Property MaxDayTraffic() As Decimal
					Get
						Parent.CheckRefresh()
						Return _MaxDayTraffic
					End Get
					Set(ByVal Value As Decimal)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MaxPeriodTraffic, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MaxDayTraffic = Value
                        End If
                    End Set
                End Property
				''' <summary>
				''' This is a private auto-property, not a field. Only the constructor assigns it,
				''' and TrafLimActive exposes it read-only.
				''' </summary>
				Private Property _TrafLimActive() As Boolean
				Public ReadOnly Property TrafLimActive() As Boolean
					Get
						Parent.CheckRefresh()
						Return _TrafLimActive
					End Get
				End Property
				''' <summary>
				''' The getter sums CurDayTraffic over all of the client's accounts, and returns 0
				''' when there are none.
				''' </summary>
				Public Property CurDayTrafficIncoming() As Decimal
					Get
						Parent.CheckRefresh()
						Dim Result As Decimal
						Result = 0
						If Not IsNothing(Parent) Then
							For Each A As Client.AutorizeInfo.AccountsInfo In Parent.Authorize.Accounts
								Result += A.CurDayTraffic
							Next
						End If
						Return Result
					End Get
					Set(ByVal Value As Decimal)
                        ' The per-account reset works as in the monthly setter: indices run from
                        ' last to first, a successful call sets that account's _CurDayTraffic to
                        ' 0, and RefreshMe runs only when every call succeeded, including when
                        ' there are no accounts.
                        Dim Result_All As Boolean = True
                        For I As Integer = Parent.Authorize.Accounts.Count - 1 To 0 Step -1
                            Dim Result As Boolean = Not Parent.API_Parent.SetTraffic(Parent.GUID, TrafficType.DayIncoming, I, Value)
                            If Result Then
                                Result_All = False
                            Else
                                Parent.Authorize.Accounts(I)._CurDayTraffic = 0
                            End If
                        Next
                        If Result_All Then
                            Parent.API_Parent.RefreshMe(Parent)
                        End If
                    End Set
                End Property
				''' <summary>
				''' Mirrors CurDayTrafficIncoming but sums CurDayTrafficOut.
				''' </summary>
				Public Property CurDayTrafficOutgoing() As Decimal
					Get
						Parent.CheckRefresh()
						Dim Result As Decimal
						Result = 0
						If Not IsNothing(Parent) Then
							For Each A As Client.AutorizeInfo.AccountsInfo In Parent.Authorize.Accounts
								Result += A.CurDayTrafficOut
							Next
						End If
						Return Result
					End Get
					Set(ByVal Value As Decimal)
                        ' Uses TrafficType.DayOutgoing and, on each successful call, zeroes the
                        ' account's _CurDayTrafficOut.
                        Dim Result_All As Boolean = True
                        For I As Integer = Parent.Authorize.Accounts.Count - 1 To 0 Step -1
                            Dim Result As Boolean = Not Parent.API_Parent.SetTraffic(Parent.GUID, TrafficType.DayOutgoing, I, Value)
                            If Result Then
                                Result_All = False
                            Else
                                Parent.Authorize.Accounts(I)._CurDayTrafficOut = 0
                            End If
                        Next
                        If Result_All Then
                            Parent.API_Parent.RefreshMe(Parent)
                        End If
                    End Set
                End Property
				Friend _StepInputSpeed As Long
				Public Property StepInputSpeed() As Long
					Get
						Parent.CheckRefresh()
						Return _StepInputSpeed
					End Get
					Set(ByVal Value As Long)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.StepInputSpeed, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _StepInputSpeed = Value
                        End If
                    End Set
                End Property
				Friend _StepOutputSpeed As Long
				Public Property StepOutputSpeed() As Long
					Get
						Parent.CheckRefresh()
						Return _StepOutputSpeed
					End Get
					Set(ByVal Value As Long)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.StepOutputSpeed, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _StepOutputSpeed = Value
                        End If
                    End Set
                End Property
				Private _StepPriority As Single = 0
				Public Property StepPriority() As Single
					Get
						Parent.CheckRefresh()
						Return _StepPriority
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.StepPriority, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _StepPriority = Value
                        End If
                    End Set
                End Property

				Private _MinInputLimit As Long
				''' <summary>
				''' Exposed as Single but stored as Long. The setter sends the Single value and
				''' caches CLng(Value), so a fractional value is rounded in the cache.
				''' </summary>
				Public Property MinInputLimit() As Single
					Get
						Parent.CheckRefresh()
						Return _MinInputLimit
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MinInputLimit, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MinInputLimit = CLng(Value)
                        End If
                    End Set
                End Property

				Private _MinOutputLimit As Long
				''' <summary>
				''' Same Single-to-Long caching as MinInputLimit.
				''' </summary>
				Public Property MinOutputLimit() As Single
					Get
						Parent.CheckRefresh()
						Return _MinOutputLimit
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MinOutputLimit, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MinOutputLimit = CLng(Value)
                        End If
                    End Set
                End Property
				Private _MinPriority As Single = 8
				Public Property MinPriority() As Single
					Get
						Parent.CheckRefresh()
						Return _MinPriority
					End Get
					Set(ByVal Value As Single)
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.MinPriority, Value)
                        If Result Then
                            Parent.CheckRefresh()
                            _MinPriority = Value
                        End If
                    End Set
                End Property
				Private _CurDayStart As Date = Nothing
				Public Property CurDayStart() As Date
					Get
						Parent.CheckRefresh()
						Return _CurDayStart
					End Get
					Set(ByVal Value As Date)
                        ' As in the monthly version, the server receives DateToBinary(Value) while
                        ' the cache keeps the Date.
                        Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.CurPeriodStart, DateToBinary(Value))
                        If Result Then
                            Parent.CheckRefresh()
                            _CurDayStart = Value
                        End If
                    End Set
                End Property
				Private _BlockOnZero As Boolean = False
				Public Property BlockOnZero() As Boolean
					Get
						Parent.CheckRefresh()
						Return _BlockOnZero
					End Get
					Set(ByVal Value As Boolean)
						Dim Result As Boolean = Parent.API_Parent.SetTrafficLimitInfoForUser(Parent, TrafficLimitsType.DayLimits, TrafficLimitsSetDataInfo.BlockOnZero, Value)
						If Result Then
							Parent.CheckRefresh()
							_BlockOnZero = Value
						End If
					End Set
				End Property
				''' <summary>
				''' The TrafLimActive_ argument is stored through the private auto-property, and
				''' that is the only place it is set.
				''' </summary>
				Friend Sub New(ByVal MaxDayTraffic_ As Decimal, ByVal Parent_ As Client, ByVal StepIntputSpeed_ As Long, ByVal StepOutputSpeed_ As Long, ByVal StepPriority_ As Single, ByVal MinInputLimit_ As Long, ByVal MinOutputLimit_ As Long, ByVal MinPriority_ As Single, ByVal BlockOnZero_ As Boolean, ByVal TrafLimActive_ As Boolean, ByVal CurDayStart_ As Date)
					_MaxDayTraffic = MaxDayTraffic_
					Parent = Parent_
					_StepInputSpeed = StepIntputSpeed_
					_StepOutputSpeed = StepOutputSpeed_
					_StepPriority = StepPriority_
					_MinInputLimit = MinInputLimit_
					_MinOutputLimit = MinOutputLimit_
					_MinPriority = MinPriority_
					_BlockOnZero = BlockOnZero_
					_TrafLimActive = TrafLimActive_
					_CurDayStart = CurDayStart_
				End Sub
			End Class

		End Class

        Partial Public Class StatusInfo

			''' <summary>
			''' Picks a credit amount according to Parent.Billing.PersonalCreditAlgoritm, then
			''' returns its negation, capped so that it never exceeds MyParams.BlockMoneySize. For
			''' example, with Absolute and PersonalCredit -300, and BlockMoneySize 100, the negation
			''' 300 is above 100, so 100 is returned. With Percent, a tariff credit of 500 and
			''' PersonalCredit 40, Result is 200 and -200 is returned.
			''' </summary>
			Public ReadOnly Property BlockLimit() As Single
				Get
					Parent.CheckRefresh()
					Dim Result As Single = 0
					Select Case Parent.Billing.PersonalCreditAlgoritm
						Case PersonalCreditAlgoritmType.AsTariff
							Result = Parent.Billing.Tariff.Tariffication.Credit
						Case PersonalCreditAlgoritmType.Percent
							Result = Parent.Billing.Tariff.Tariffication.Credit * (Parent.Billing.PersonalCredit / 100)
						Case PersonalCreditAlgoritmType.Absolute
							Result = Parent.Billing.PersonalCredit
						' Any algorithm value not listed falls back to the tariff credit, the same
						' as AsTariff.
						Case Else
							Result = Parent.Billing.Tariff.Tariffication.Credit
					End Select
					' Comparing and returning the negation makes BlockMoneySize an upper bound on
					' the returned value, not on the credit itself.
					If -Result > MyParams.BlockMoneySize Then
						Result = -MyParams.BlockMoneySize
					End If
					Return -Result
				End Get
			End Property
			Public ReadOnly Property IsConnected() As Boolean
				Get
					Parent.CheckRefresh()
					Return _IsConnected
				End Get
			End Property
			''' <summary>
			''' The local _IsConnected flag is cleared only when the server-side disconnect
			''' succeeds. A full refresh follows only if AutoUpdate is on, and on failure nothing
			''' local changes.
			''' </summary>
			Public Function DisconnectClient() As Boolean
				Dim Result As Boolean = Parent.API_Parent.DisconnectClient(Parent._GUID)
				If Result Then
					_IsConnected = False
					If Parent.API_Parent.AutoUpdate Then
						Parent.API_Parent.RefreshMe(Parent)
					End If
				End If
				Return Result
			End Function
			''' <summary>
			''' This list is filled by other code in the assembly. AuthorizedAt returns a read-only
			''' wrapper over this same list, not a copy, so later changes to the list show through
			''' the wrapper.
			''' </summary>
			Friend _AuthorizedAt As List(Of MikroTik)
			Public ReadOnly Property AuthorizedAt() As ReadOnlyCollection(Of MikroTik)
				Get
					Parent.CheckRefresh()
					Return _AuthorizedAt.AsReadOnly
				End Get
			End Property
			''' <summary>
			''' Returns Billing's own dictionary object rather than a copy, so changes made through
			''' it by a caller affect the cached billing state.
			''' </summary>
			Public ReadOnly Property BallancingInterface() As Dictionary(Of MikroTik, String)
				Get
					Parent.CheckRefresh()
					Return Parent.Billing._BallancingInterface
				End Get
			End Property
			''' <summary>
			''' The dictionary is cleared only after the server reset reports success, and a refresh
			''' follows only when AutoUpdate is set.
			''' </summary>
			Public Function ResetBallancingInterface() As Boolean
				Dim Result As Boolean = Parent.API_Parent.ResetBallancingInterface(Parent._GUID)
				If Result Then
					Parent.Billing._BallancingInterface.Clear()
					If Parent.API_Parent.AutoUpdate Then
						Parent.API_Parent.RefreshMe(Parent)
					End If
				End If
				Return Result
			End Function
			''' <summary>
			''' True only when _TurboGUID is strictly greater than 10000, so a value of 10000 gives
			''' False and 10001 gives True.
			''' </summary>
			Public ReadOnly Property IsTurbo() As Boolean
				Get
					Parent.CheckRefresh()
					Return Parent.Billing._TurboGUID > 10000
				End Get
			End Property
			''' <summary>
			''' Uses the same strict threshold of 10000 as IsTurbo, applied to _PromisedPaymentGUID.
			''' </summary>
			Public ReadOnly Property IsPromisedPayment() As Boolean
				Get
					Parent.CheckRefresh()
					Return Parent.Billing._PromisedPaymentGUID > 10000
				End Get
			End Property
		End Class
	End Class
End Class
