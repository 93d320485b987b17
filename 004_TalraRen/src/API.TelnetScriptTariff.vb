' Wraps telnet connections, stored scripts with their schedules, and tariffs as local objects that
' cache field values and pass changes to a parent API object. Getters first run CheckRefresh,
' which asks the API to RefreshMe the object when AutoUpdate is on and the cache is older than
' AutoUpdateInterval seconds. Setters send the change through SetTelnetParam, SetScriptParam or
' SetTariffData and store it locally only when that call returns True. SchedulerInfo and
' TarifficationInfo reach the API through their owning Script or Tariff. Constructors are Friend,
' so instances are built inside the assembly and given their parent API there.
Option Explicit On
Imports System.Collections.ObjectModel
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Ionic.Zip

Partial Public Class API
    Partial Public Class TelnetConnection
        ''' <summary>
        ''' CheckRefresh measures cache age from this timestamp. It starts at construction time, so
        ''' a new object does not trigger a refresh until AutoUpdateInterval seconds have passed.
        ''' </summary>
        Friend LastRefresh As Date = Now()
        ''' <summary>
        ''' The backing fields are Friend, so code elsewhere in the assembly can fill them directly.
        ''' That bypasses the property setters, each of which would send a change request to the
        ''' API.
        ''' </summary>
        Friend _GUID As Long = 0
        Friend _Name As String = ""
        Friend _IsSSH As Boolean = False
        Friend _IP As String = ""
        ''' <summary>
        ''' Defaults to 23, the standard telnet port; the constructor overwrites it with the
        ''' supplied port.
        ''' </summary>
        Friend _Port As Integer = 23
        Friend _Timeout As Integer = 10
        Friend _Login As String = ""
        Friend _Password As String = ""
        Friend _Comment As String = ""
        ''' <summary>
        ''' Exposed only through the read-only Connected property, so it changes only through the
        ''' constructor or direct writes from inside the assembly.
        ''' </summary>
        Friend _Connected As Boolean = False

        ''' <summary>
        ''' Refreshes the whole connection from the API when auto-update is enabled and the cache is
        ''' stale. Example: with AutoUpdateInterval 30 and LastRefresh 45 seconds ago, the age 45
        ''' exceeds 30 and RefreshMe runs; at 20 seconds nothing happens. With AutoUpdate off,
        ''' getters always return the cached values.
        ''' </summary>
        Private Sub CheckRefresh()
            If API_Parent.AutoUpdate Then
                ' If the clock has moved back, LastRefresh lies in the future and the age would
                ' stay negative, so no refresh would ever happen. Resetting it to Date.MinValue
                ' makes the age huge and forces a refresh on the next comparison.
                If Me.LastRefresh > Now() Then Me.LastRefresh = Date.MinValue
                ' The comparison is strict, so an age exactly equal to the interval does not
                ' refresh yet.
                If (Now() - Me.LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then
                    API_Parent.RefreshMe(Me, False)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Read without CheckRefresh: the identifier is set once by the constructor and has no
        ''' setter here.
        ''' </summary>
        ReadOnly Property GUID() As Long
            Get
                Return Me._GUID
            End Get
        End Property
        ''' <summary>
        ''' Each settable property follows one pattern. The getter refreshes if stale and returns
        ''' the cache. The setter asks the API to apply the change and, only on success, runs the
        ''' refresh check and then stores the value.
        ''' </summary>
        Property Name() As String
            Get
                CheckRefresh()
                Return Me._Name
            End Get
            Set(ByVal value As String)
                ' A False result raises nothing and leaves the cached value untouched, so the
                ' property silently keeps its old value.
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Name, value)
                If TMP Then
                    ' The refresh check runs before the assignment, so the value just set is what
                    ' ends up in the cache even if the refresh brings in other data.
                    CheckRefresh()
                    Me._Name = value
                End If
            End Set
        End Property
        Property IsSSH() As Boolean
            Get
                CheckRefresh()
                Return Me._IsSSH
            End Get
            Set(ByVal value As Boolean)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.IsSSH, value)
                If TMP Then
                    CheckRefresh()
                    Me._IsSSH = value
                End If
            End Set
        End Property
        Property IP() As String
            Get
                CheckRefresh()
                Return Me._IP
            End Get
            Set(ByVal value As String)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.IP, value)
                If TMP Then
                    CheckRefresh()
                    Me._IP = value
                End If
            End Set
        End Property
        Property Port() As Integer
            Get
                CheckRefresh()
                Return Me._Port
            End Get
            Set(ByVal value As Integer)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Port, value)
                If TMP Then
                    CheckRefresh()
                    Me._Port = value
                End If
            End Set
        End Property
        Property Timeout() As Integer
            Get
                CheckRefresh()
                Return Me._Timeout
            End Get
            Set(ByVal value As Integer)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Timeout, value)
                If TMP Then
                    CheckRefresh()
                    Me._Timeout = value
                End If
            End Set
        End Property
        Property Login() As String
            Get
                CheckRefresh()
                Return Me._Login
            End Get
            Set(ByVal value As String)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Login, value)
                If TMP Then
                    CheckRefresh()
                    Me._Login = value
                End If
            End Set
        End Property
        Property Password() As String
            Get
                CheckRefresh()
                Return Me._Password
            End Get
            Set(ByVal value As String)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Password, value)
                If TMP Then
                    CheckRefresh()
                    Me._Password = value
                End If
            End Set
        End Property

        Property Enabled() As Boolean
            Get
                CheckRefresh()
                Return Me._Enabled
            End Get
            Set(ByVal value As Boolean)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Enabled, value)
                If TMP Then
                    CheckRefresh()
                    Me._Enabled = value
                End If
            End Set
        End Property
        Property Comment() As String
            Get
                CheckRefresh()
                Return Me._Comment
            End Get
            Set(ByVal value As String)
                Dim TMP As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Comment, value)
                If TMP Then
                    CheckRefresh()
                    Me._Comment = value
                End If
            End Set
        End Property
        ReadOnly Property Connected() As Boolean
            Get
                CheckRefresh()
                Return Me._Connected
            End Get
        End Property
        ''' <summary>
        ''' Sends a command through the same SetTelnetParam channel as the settings, using the Send
        ''' selector, and returns the API's success flag unchanged. The refresh check runs
        ''' afterwards whether or not the send succeeded, and no cached field is modified here.
        ''' </summary>
        Function Send(ByVal TelnetCommand As String) As Boolean
            Dim RET As Boolean = API_Parent.SetTelnetParam(Me, TelnetParams.Send, TelnetCommand)
            CheckRefresh()
            Return RET
        End Function

        ''' <summary>
        ''' Forces a refresh through the API regardless of AutoUpdate and of how old the cache is.
        ''' </summary>
        Sub Update()
            API_Parent.RefreshMe(Me, False)
        End Sub
        ''' <summary>
        ''' Returns the API's result and leaves this object's cached fields as they are, unlike
        ''' Tariff.Remove, which clears its object.
        ''' </summary>
        Function Remove() As Boolean
            Dim RET As Boolean = API_Parent.RemoveTelnet(Me)
            Return RET
        End Function
        ''' <summary>
        ''' Copies the supplied values into the cache. _IsSSH and _Timeout are not parameters and
        ''' keep their declared defaults of False and 10. API_Parent is assigned last, but nothing
        ''' here reads it, so the order does not matter.
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Long, ByVal IP_ As String, ByVal Port_ As Integer, ByVal Login_ As String, ByVal Password_ As String,
                       ByVal Enabled_ As Boolean, ByVal Comment_ As String, ByVal Name_ As String,
                       ByVal Connected_ As Boolean, ByVal Parent_API_ As API)
            _GUID = GUID_
            _IP = IP_
            _Port = Port_
            _Login = Login_
            _Password = Password_
            _Enabled = Enabled_
            _Comment = Comment_
            _Name = Name_
            _Connected = Connected_
            API_Parent = Parent_API_
        End Sub
    End Class
    ''' <summary>
    ''' Local proxy for a stored script. It uses the same cache-and-refresh pattern as
    ''' TelnetConnection but sends changes through SetScriptParam, and it owns a SchedulerInfo that
    ''' holds when the script runs.
    ''' </summary>
    Class Script
        Friend LastRefresh As Date = Now()
        Friend _GUID As Long = 0
        Friend _Name As String = ""
        Friend _ScriptText As String = ""
        ''' <summary>
        ''' With no initializer, this holds the default Date, Date.MinValue, until the constructor
        ''' sets it.
        ''' </summary>
        Friend _LastRun As Date
        ''' <summary>
        ''' Like _LastRun, this is exposed read-only. The only local change is the LastRun stamp
        ''' made in Execute, so the run count moves only when values come from the API.
        ''' </summary>
        Friend _RunsCount As Long = 0
        Friend _IgnoreErrors As Boolean
        ''' <summary>
        ''' This is a public field, so callers can replace or clear it. SchedulerInfo code relies on
        ''' its own Parent link, not on this field.
        ''' </summary>
        Public Scheduler As SchedulerInfo
        Private Sub CheckRefresh()
            If Parent_API.AutoUpdate Then
                If Me.LastRefresh > Now() Then Me.LastRefresh = Date.MinValue
                If (Now() - Me.LastRefresh).TotalSeconds > Parent_API.AutoUpdateInterval Then
                    Parent_API.RefreshMe(Me, False)
                End If
            End If
        End Sub
        ReadOnly Property GUID() As Long
            Get
                Return Me._GUID
            End Get
        End Property
        Property Name() As String
            Get
                CheckRefresh()
                Return Me._Name
            End Get
            Set(ByVal value As String)
                Dim TMP As Boolean = Parent_API.SetScriptParam(Me, ScriptParamsSetInfo.Name, value)
                If TMP Then
                    CheckRefresh()
                    Me._Name = value
                End If
            End Set
        End Property
        Property ScriptText() As String
            Get
                CheckRefresh()
                Return Me._ScriptText
            End Get
            Set(ByVal value As String)
                Dim TMP As Boolean = Parent_API.SetScriptParam(Me, ScriptParamsSetInfo.ScriptText, value)
                If TMP Then
                    CheckRefresh()
                    Me._ScriptText = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every getter and setter goes through this link, so it must be set before any property is
        ''' used. The constructor assigns it before building Scheduler, whose refresh checks reach
        ''' the API through Parent.Parent_API.
        ''' </summary>
        Friend Parent_API As API
        ReadOnly Property LastRun() As Date
            Get
                CheckRefresh()
                Return Me._LastRun
            End Get
        End Property
        ReadOnly Property RunsCount() As Long
            Get
                CheckRefresh()
                Return Me._RunsCount
            End Get
        End Property
        Property IgnoreErrors() As Boolean
            Get
                CheckRefresh()
                Return Me._IgnoreErrors
            End Get
            Set(ByVal value As Boolean)
                Dim TMP As Boolean = Parent_API.SetScriptParam(Me, ScriptParamsSetInfo.IgnoreErrors, value)
                If TMP Then
                    CheckRefresh()
                    Me._IgnoreErrors = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Asks the API to run the script, passing an empty string as the unused value. On success,
        ''' LastRun is stamped with the local time at once, while RunsCount is not incremented here.
        ''' The stamp comes before CheckRefresh, so a refresh triggered in this call can replace it
        ''' with the API's value.
        ''' </summary>
        Function Execute() As Boolean
            Dim TMP As Boolean = Parent_API.SetScriptParam(Me, ScriptParamsSetInfo.Execute, "")
            If TMP Then Me._LastRun = Now()
            CheckRefresh()
            Return TMP
        End Function
        Sub Update()
            Parent_API.RefreshMe(Me, False)
        End Sub
        ''' <summary>
        ''' Removal goes through SetScriptParam with the Remove selector and an empty value. The
        ''' object's fields are left unchanged.
        ''' </summary>
        Function Remove() As Boolean
            Return Parent_API.SetScriptParam(Me, ScriptParamsSetInfo.Remove, "")
        End Function

        ''' <summary>
        ''' Takes both the script fields and the schedule fields in one call and hands the schedule
        ''' part to a new SchedulerInfo.
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Long, ByVal Name_ As String, ByVal ScriptText_ As String, ByVal LastRun_ As Date, ByVal RunsCount_ As Long, ByVal IgnoreErrors_ As Boolean, ByVal Enabled_ As Boolean, ByVal Period_ As Integer, ByVal Days_ As Boolean(), ByVal Hours_ As Boolean(), ByVal Parent_API_ As API)
            Me._GUID = GUID_
            Me._Name = Name_
            Me._ScriptText = ScriptText_
            Me._LastRun = LastRun_
            Me._RunsCount = RunsCount_
            Me._IgnoreErrors = IgnoreErrors_
            Parent_API = Parent_API_
            ' Built last, after Parent_API is set, because the scheduler reaches the API only
            ' through this script.
            Scheduler = New SchedulerInfo(Enabled_, Period_, Days_, Hours_, Me)
        End Sub
        ''' <summary>
        ''' Schedule of a script: an enable flag, a period, day-of-month flags and hour flags. It
        ''' keeps its own LastRefresh but has no API link of its own. Every request names the owning
        ''' Script, so the API knows which script's schedule to change.
        ''' </summary>
        Class SchedulerInfo
            Friend LastRefresh As Date = Now()
            Private Parent As Script
            Private _Enabled As Boolean
            ''' <summary>
            ''' The default of 60 is replaced by the constructor's Period_.
            ''' </summary>
            Private _Period As Integer = 60
            ''' <summary>
            ''' VB array bounds are inclusive, so _Days(30) holds 31 entries (indices 0 to 30) and
            ''' _Hours(23) holds 24. The constructor replaces both by assigning the caller's array
            ''' references, so their actual lengths are whatever the caller passed.
            ''' </summary>
            Private _Days(30) As Boolean
            Private _Hours(23) As Boolean

            ''' <summary>
            ''' Applies the same staleness rule as Script.CheckRefresh, but uses this object's own
            ''' LastRefresh and passes the SchedulerInfo itself to RefreshMe.
            ''' </summary>
            Private Sub CheckRefresh()
                If Parent.Parent_API.AutoUpdate Then
                    If Me.LastRefresh > Now() Then Me.LastRefresh = Date.MinValue
                    If (Now() - Me.LastRefresh).TotalSeconds > Parent.Parent_API.AutoUpdateInterval Then
                        Parent.Parent_API.RefreshMe(Me, False)
                    End If
                End If
            End Sub
            Property Enabled() As Boolean
                Get
                    CheckRefresh()
                    Return Me._Enabled
                End Get
                Set(ByVal value As Boolean)
                    ' The request names the parent Script and the Enabled selector; the scheduler
                    ' object itself is not passed to the API.
                    Dim TMP As Boolean = Parent.Parent_API.SetScriptParam(Parent, ScriptParamsSetInfo.Enabled, value)
                    If TMP Then
                        CheckRefresh()
                        Me._Enabled = value
                    End If
                End Set
            End Property
            Property Period() As Integer
                Get
                    CheckRefresh()
                    Return Me._Period
                End Get
                Set(ByVal value As Integer)
                    Dim TMP As Boolean = Parent.Parent_API.SetScriptParam(Parent, ScriptParamsSetInfo.Period, value)
                    If TMP Then
                        CheckRefresh()
                        Me._Period = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Default property indexed by day of month from 1 to 31, so script.Scheduler(5) reads
            ''' day 5. Each 1-based day maps to a 0-based slot: day 5 reads _Days(4) and day 31
            ''' reads _Days(30). An out-of-range day in the getter throws before any refresh.
            ''' </summary>
            Default Property Days(ByVal Day As Integer) As Boolean
                Get
                    If Day < 1 Or Day > 31 Then Throw New Exception("Day should be in the range from 1 to 31!")
                    CheckRefresh()
                    Return Me._Days(Day - 1)
                End Get
                Set(ByVal value As Boolean)
                    ' The new flag and the 1-based day go to the API together in one array
                    ' argument. On success the flag is stored at Day - 1, e.g. Scheduler(31) =
                    ' True sends {True, 31} and sets _Days(30).
                    Dim TMP As Boolean = Parent.Parent_API.SetScriptParam(Parent, ScriptParamsSetInfo.Days, {value, Day})
                    If TMP Then
                        CheckRefresh()
                        Me._Days(Day - 1) = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Hours are 0-based, from 0 to 23, and index _Hours directly, so Hours(7) reads
            ''' _Hours(7). This is not the default property, so callers must name it, as in
            ''' Scheduler.Hours(7).
            ''' </summary>
            Property Hours(ByVal Hour As Integer) As Boolean
                Get
                    If Hour < 0 Or Hour > 23 Then Throw New Exception("Hour should be in the range from 0 to 23!")
                    CheckRefresh()
                    Return Me._Hours(Hour)
                End Get
                Set(ByVal value As Boolean)
                    ' As with Days, the flag and the hour travel together in one array, and the
                    ' cached slot is written only after the API reports success.
                    Dim TMP As Boolean = Parent.Parent_API.SetScriptParam(Parent, ScriptParamsSetInfo.Hours, {value, Hour})
                    If TMP Then
                        CheckRefresh()
                        Me._Hours(Hour) = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Receives the arrays built by the caller. Parent is set last, and nothing in this
            ''' constructor reads it.
            ''' </summary>
            Friend Sub New(ByVal Enabled_ As Boolean, ByVal Period_ As Integer, ByVal Days_ As Boolean(), ByVal Hours_ As Boolean(), ByVal Parent_ As Script)
                Me._Enabled = Enabled_
                Me._Period = Period_
                Me._Days = Days_
                Me._Hours = Hours_
                Parent = Parent_
            End Sub
        End Class
    End Class
    Partial Class Tariff
        ''' <summary>
        ''' Identifier sent with every SetTariffData request; Dispose resets it to 0.
        ''' </summary>
        Friend _GUID As Long = 0
        Friend LastRefresh As Date = Now()
        Friend _Note As String = ""
        Friend _Name As String = ""
        ''' <summary>
        ''' Upper-case copy of the name, made once in the constructor.
        ''' </summary>
        Friend _NameUP As String = ""
        ''' <summary>
        ''' The settings groups are public fields holding nested objects. The constructor does not
        ''' create them, so they stay Nothing until assigned, and Dispose sets them back to Nothing.
        ''' </summary>
        Public Tariffication As TarifficationInfo
        Public Automatization As AutomatizationInfo
        Public Billing As BillingInfo
        Public ChangeTariffConditions As ChangeTariffConditionsInfo
        Public Options As OptionsInfo
        Public LinkedServices As LinkedServicesInfo
        ''' <summary>
        ''' Link to the API. TarifficationInfo reaches both the API and the refresh logic through
        ''' its _Parent tariff rather than holding its own link.
        ''' </summary>
        Friend API_Parent As API
        ReadOnly Property GUID As Long
            Get
                Return Me._GUID
            End Get
        End Property
        Sub Update()
            API_Parent.RefreshMe(Me, False)
        End Sub
        ''' <summary>
        ''' This method is Private, but VB lets nested classes such as TarifficationInfo call it
        ''' through _Parent. The tariff and its settings groups therefore share this one LastRefresh
        ''' and refresh as a whole.
        ''' </summary>
        Private Sub CheckRefresh()
            If API_Parent.AutoUpdate Then
                If Me.LastRefresh > Now() Then Me.LastRefresh = Date.MinValue
                If (Now() - Me.LastRefresh).TotalSeconds > API_Parent.AutoUpdateInterval Then
                    API_Parent.RefreshMe(Me, False)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Clears the local object: the settings groups become Nothing, the GUID becomes 0, and
        ''' LastRefresh becomes New Date, which is Date.MinValue. With AutoUpdate on, the next
        ''' getter then sees a huge age and requests a refresh. This is an ordinary Friend method,
        ''' not an IDisposable implementation.
        ''' </summary>
        Friend Sub Dispose()
            Automatization = Nothing
            Billing = Nothing
            ChangeTariffConditions = Nothing
            LastRefresh = New Date
            LinkedServices = Nothing
            Options = Nothing
            Tariffication = Nothing
            _GUID = 0
            _Name = Nothing
            _NameUP = Nothing
        End Sub
        Property Note() As String
            Get
                CheckRefresh()
                Return Me._Note
            End Get
            Set(ByVal value As String)
                ' Tariff setters identify the tariff by _GUID plus a class selector and a
                ' parameter selector, rather than passing the object as the telnet and script
                ' setters do. Note and Name are sent under the Tariffication class.
                Dim TMP As Boolean = API_Parent.SetTariffData(_GUID, TariffClassInfo.Tariffication, TariffParamsInfo.Note, value)
                If TMP Then
                    CheckRefresh()
                    Me._Note = value
                End If
            End Set
        End Property
        Property Name() As String
            Get
                CheckRefresh()
                Return Me._Name
            End Get
            Set(ByVal value As String)
                Dim TMP As Boolean = API_Parent.SetTariffData(_GUID, TariffClassInfo.Tariffication, TariffParamsInfo.Name, value)
                If TMP Then
                    CheckRefresh()
                    Me._Name = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Name_ must not be Nothing, since ToUpper is called on it and would throw a
        ''' NullReferenceException.
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Long, ByVal Name_ As String, ByVal Parent_API_ As API)
            _GUID = GUID_
            _Name = Name_
            Me._NameUP = Name_.ToUpper
            API_Parent = Parent_API_
        End Sub
#Region "Functions"
        ''' <summary>
        ''' The three overloads share two API calls. This one returns every client of the tariff as
        ''' a read-only collection, passing an empty login and a zero GUID as the unused keys.
        ''' </summary>
        Public Function GetClients() As ReadOnlyCollection(Of Client)
            Return API_Parent.GetUsersFromTariff(Me, "", 0)
        End Function
        ''' <summary>
        ''' Looks up one client of this tariff by GUID, with an empty login as the unused key.
        ''' </summary>
        Public Function GetClients(ByVal ClientGUID As Long) As Client
            Return API_Parent.GetUsersFromTariff2(Me, "", ClientGUID)
        End Function
        ''' <summary>
        ''' Looks up one client of this tariff by login, with a zero GUID as the unused key.
        ''' </summary>
        Public Function GetClients(ByVal ClientLogin As String) As Client
            Return API_Parent.GetUsersFromTariff2(Me, ClientLogin, 0)
        End Function
#End Region
        ''' <summary>
        ''' Dispose runs whatever the API returned. Even when removal reports False, the local
        ''' object is cleared and its GUID is 0 afterwards, and the result is still returned to the
        ''' caller.
        ''' </summary>
        Function Remove() As Boolean
            Dim RET As Boolean = API_Parent.RemoveTariff(Me)
            Dispose()
            Return RET
        End Function
#Region "Configarions"
#Region "Tariffication"
        Partial Class TarifficationInfo
            ''' <summary>
            ''' These are the tariffication settings of one tariff. Every property refreshes and
            ''' writes through _Parent, using _Parent._GUID and the Tariffication class selector, so
            ''' this object has no identity of its own beyond its tariff.
            ''' </summary>
            Private _PayIfActive As Boolean
            Private _SpeedWhenBlockedType As SpeedWhenBlockedType
            Private _SpeedWhenBlocked As Integer
            Private _FreeTraffic As Single
            Friend _FreeTime As Long
            Private _FeePeriod As Single
            ''' <summary>
            ''' Must be set before any property is used, since every getter and setter dereferences
            ''' it.
            ''' </summary>
            Friend _Parent As Tariff
            ''' <summary>
            ''' The getter calls the owning tariff's CheckRefresh, so a stale cache refreshes the
            ''' whole Tariff rather than just this group. The setter writes locally only on success,
            ''' after the refresh check.
            ''' </summary>
            Property NoPayAtLastDays() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._NoPayAtLastDays
                End Get
                Set(ByVal value As Single)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.NoPayAtLastDays, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._NoPayAtLastDays = value
                    End If
                End Set
            End Property
            Property SimpleQueueParent() As String
                Get
                    _Parent.CheckRefresh()
                    Return Me._SimpleQueueParent
                End Get
                Set(ByVal value As String)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.SimpleQueueParent, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._SimpleQueueParent = value
                    End If
                End Set
            End Property
            Property UseBlockTariff() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return Me._UseBlockTariff
                End Get
                Set(ByVal value As Boolean)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.UseBlockTariff, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._UseBlockTariff = value
                    End If
                End Set
            End Property
            Property SubscriptionFee() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._SubscriptionFee
                End Get
                Set(ByVal value As Single)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.SubscriptionFee, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._SubscriptionFee = value
                    End If
                End Set
            End Property
            Property PortFee() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._PortFee
                End Get
                Set(ByVal value As Single)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PortFee, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PortFee = value
                    End If
                End Set
            End Property
            Property PortFeeMaxDays() As Integer
                Get
                    _Parent.CheckRefresh()
                    Return Me._PortFeeMaxDays
                End Get
                Set(ByVal value As Integer)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PortFeeMaxDays, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PortFeeMaxDays = value
                    End If
                End Set
            End Property
            Property PayIfstopedDays() As Integer
                Get
                    _Parent.CheckRefresh()
                    Return Me._PayIfstopedDays
                End Get
                Set(ByVal value As Integer)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PayIfstopedDays, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PayIfstopedDays = value
                    End If
                End Set
            End Property
            Property PayIfStopedType() As Integer
                Get
                    _Parent.CheckRefresh()
                    Return Me._PayIfStopedType
                End Get
                Set(ByVal value As Integer)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PayIfStopedType, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PayIfStopedType = value
                    End If
                End Set
            End Property
            Property GracePeriod() As Integer
                Get
                    _Parent.CheckRefresh()
                    Return Me._GracePeriod
                End Get
                Set(ByVal value As Integer)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.GracePeriod, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._GracePeriod = value
                    End If
                End Set
            End Property
            Property InputTrafficCost() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._InputTrafficCost
                End Get
                Set(ByVal value As Single)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.InputTrafficCost, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._InputTrafficCost = value
                    End If
                End Set
            End Property
            Property OutputTrafficCost() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._OutputTrafficCost
                End Get
                Set(ByVal value As Single)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.OutputTrafficCost, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._OutputTrafficCost = value
                    End If
                End Set
            End Property
            Property Credit() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._Credit
                End Get
                Set(ByVal value As Single)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.Credit, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._Credit = value
                    End If
                End Set
            End Property
            Property CreditSpeedType() As SpeedWhenCreditType
                Get
                    _Parent.CheckRefresh()
                    Return Me._CreditSpeedType
                End Get
                Set(ByVal value As SpeedWhenCreditType)
                    If value < 0 And value > 1 Then Throw New Exception("Bad value!")
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.CreditSpeedType, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._CreditSpeedType = value
                    End If
                End Set
            End Property
            Property CreditSpeed() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._CreditSpeed
                End Get
                Set(ByVal value As Single)
                    ' The property is named CreditSpeed, but the request uses the CreditSpeedProz
                    ' parameter selector; keep that pairing when renaming either side.
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.CreditSpeedProz, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._CreditSpeed = value
                    End If
                End Set
            End Property
            Property PaymentType() As TariffPaymentType
                Get
                    _Parent.CheckRefresh()
                    Return Me._PaymentType
                End Get
                Set(ByVal value As TariffPaymentType)
                    If value < 0 And value > 1 Then Throw New Exception("Bad value!")
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PaymentType, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PaymentType = value
                    End If
                End Set
            End Property
            Property TarifficationPeriod() As TarifficationPeriodType
                Get
                    _Parent.CheckRefresh()
                    Return Me._TarifficationPeriod
                End Get
                Set(ByVal value As TarifficationPeriodType)
                    If value < 0 And value > 4 Then Throw New Exception("Bad value!")
                    ' Sent under the TarifficationPeriodType parameter selector, whose name
                    ' differs from the property's.
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.TarifficationPeriodType, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._TarifficationPeriod = value
                    End If
                End Set
            End Property
            Property TarifficationMonthPeriod() As TarifficationMonthPeriodType
                Get
                    _Parent.CheckRefresh()
                    Return Me._TarifficationMonthPeriod
                End Get
                Set(ByVal value As TarifficationMonthPeriodType)
                    ' Rejects values outside 0 to 1 before any request is made. Setting 2 throws
                    ' and leaves both the API and the cache untouched, while 0 and 1 pass through.
                    If value < 0 Or value > 1 Then Throw New Exception("Bad value!")
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.TarifficationMonthPeriod, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._TarifficationMonthPeriod = value
                    End If
                End Set
            End Property
            Property PayIfActive() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return Me._PayIfActive
                End Get
                Set(ByVal value As Boolean)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PayIfActive, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PayIfActive = value
                    End If
                End Set
            End Property
            Property MinTrafficForSubscriptionFee() As Single
                Get
                    _Parent.CheckRefresh()
                    Return Me._MinTrafficForSubscriptionFee
                End Get
                Set(ByVal value As Single)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.MinTrafficForSubscriptionFee, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._MinTrafficForSubscriptionFee = value
                    End If
                End Set
            End Property
            Property PartialFee() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return Me._PartialFee
                End Get
                Set(ByVal value As Boolean)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PartialFee, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PartialFee = value
                    End If
                End Set
            End Property
            Property PartialFeeType() As PartialFeeTypeInfo
                Get
                    _Parent.CheckRefresh()
                    Return Me._PartialFeeType
                End Get
                Set(ByVal value As PartialFeeTypeInfo)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PartialFeeType, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PartialFeeType = value
                    End If
                End Set
            End Property
            Property PartPayAfterDays() As Integer
                Get
                    _Parent.CheckRefresh()
                    Return Me._PartPayAfterDays
                End Get
                Set(ByVal value As Integer)
                    ' The property is PartPayAfterDays, but the value is sent under the
                    ' PartialFeeAfterDays selector.
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PartialFeeAfterDays, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PartPayAfterDays = value
                    End If
                End Set
            End Property
            Property AfterBlockMonthPaymentNeeded() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return Me._AfterBlockMonthPaymentNeeded
                End Get
                Set(ByVal value As Boolean)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.AfterBlockMonthPaymentNeeded, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._AfterBlockMonthPaymentNeeded = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' PayIfStoped is a flag separate from PayIfStopedType and PayIfstopedDays, and each is
            ''' sent under its own selector.
            ''' </summary>
            Property PayIfStoped() As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return Me._PayIfStoped
                End Get
                Set(ByVal value As Boolean)
                    Dim TMP As Boolean = _Parent.API_Parent.SetTariffData(_Parent._GUID, TariffClassInfo.Tariffication, TariffParamsInfo.PayIfStoped, value)
                    If TMP Then
                        _Parent.CheckRefresh()
                        Me._PayIfStoped = value
                    End If
                End Set
            End Property

        End Class
#End Region
#End Region

    End Class
End Class
