' Client-side object wrappers that mirror records held by the API: RADIUS attributes, IPv4 ranges,
' scheduled SMS entries, MikroTik routers, IP pools, and LAN interfaces with their speed-and-time
' intervals. Each object caches its values in Friend fields and keeps a back-reference to the API
' instance. Getters first call CheckRefresh, which asks the API to RefreshMe when AutoUpdate is on
' and the cached data is older than AutoUpdateInterval seconds. Setters and Add/Remove methods
' route the change through an API method, then refresh or update the cache. Ranges and RADIUS
' attributes take their freshness from a Tariff or Group parent, and intervals take theirs from
' their LANInterface.
Imports TalraRen.Core
Imports System.Net.Mail
Imports Ionic.Zip
Imports System.Security.Cryptography
Imports TalraRen.API.SettingsType
Imports TalraRen.MySQL
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel
Imports TalraRen.API.ClientType
Imports TalraRen.API.RemoteDevType
Imports TalraRen.API.SpeedAndTimeIntervalType

Partial Public Class API

#Region "Types"

    Partial Public Class RADIUS_Attribute_Info

        ''' <summary>
        ''' Defaults to -1 and is set only by the constructor; the setters and Remove hand the whole
        ''' object to the API rather than this value alone.
        ''' </summary>
        Friend _GUID As Integer = -1

        ''' <summary>
        ''' Parent_ is typed Object; CheckRefresh only reads a refresh timestamp from it when it is
        ''' a Tariff or a Group.
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Integer, ByVal Name_ As String, ByVal Value_ As String, ByVal API_Parent_ As API, ByVal Parent_ As Object)
            Me._GUID = GUID_
            Me._Name = Name_
            Me._Value = Value_
            Me.API_Parent = API_Parent_
            Me._Parent = Parent_
        End Sub

        ''' <summary>
        ''' Has no timestamp of its own and reuses the parent's LastRefresh. With AutoUpdateInterval
        ''' 30 and a parent refreshed 45 seconds ago, 45 &gt; 30, so RefreshMe is called on the
        ''' parent rather than on this attribute. A parent that is neither Tariff nor Group leaves
        ''' LastRefresh at DateTime.MinValue, so the elapsed time is enormous and the parent is
        ''' refreshed on that access.
        ''' </summary>
        Private Sub CheckRefresh()
            If Me.API_Parent.AutoUpdate = True Then
                Dim LastRefresh As DateTime

                If TypeOf Me._Parent Is Tariff Then
                    LastRefresh = DirectCast(Me._Parent, Tariff).LastRefresh
                ElseIf TypeOf Me._Parent Is Group Then
                    LastRefresh = DirectCast(Me._Parent, Group).LastRefresh
                End If

                ' A timestamp in the future would give a negative elapsed time and suppress
                ' refreshing; resetting it to Nothing (DateTime.MinValue) forces a refresh
                ' instead.
                If LastRefresh > Now Then LastRefresh = Nothing
                If (Now - LastRefresh).TotalSeconds > Me.API_Parent.AutoUpdateInterval Then
                    Me.API_Parent.RefreshMe(Me._Parent)
                End If
            End If
        End Sub

        Private _Name As String = ""
        Public Property Name() As String
            Get
                Me.CheckRefresh()
                Return Me._Name
            End Get
            Set(ByVal value As String)
                ' The API call is skipped when there is no API parent, and the local field below
                ' is assigned whether or not SetRadiusData returned True, so the cached value can
                ' differ from what the API stored.
                If IsNothing(Me.API_Parent) = False Then
                    Dim temp As Boolean = Me.API_Parent.SetRadiusData(Me, RangeParamType.FirstIP, value)
                    If temp = True Then
                        Me.CheckRefresh()
                    End If
                End If
                Me._Name = value
            End Set
        End Property

        Private _Value As String = ""
        Public Property Value() As String
            Get
                Me.CheckRefresh()
                Return Me._Value
            End Get
            Set(ByVal value As String)
                ' Same flow as Name: SetRadiusData is called with RangeParamType.LastIP, and the
                ' cached value is overwritten regardless of the result.
                If IsNothing(Me.API_Parent) = False Then
                    Dim temp As Boolean = Me.API_Parent.SetRadiusData(Me, RangeParamType.LastIP, value)
                    If temp = True Then
                        Me.CheckRefresh()
                    End If
                End If
                Me._Value = value
            End Set
        End Property

        ''' <summary>
        ''' Delegates entirely to the API and returns its result; this object's fields are left
        ''' unchanged.
        ''' </summary>
        Public Function Remove() As Boolean
            Return Me.API_Parent.RemoveRADIUSattr(Me._Parent, Me)
        End Function
    End Class

    ''' <summary>
    ''' One IPv4 range, stored as dotted-quad strings, owned by a Tariff or Group, or standalone
    ''' when built with the two-argument constructor.
    ''' </summary>
    Public Class IPRange

        ''' <summary>
        ''' 9999+
        ''' </summary>
        Friend _GUID As Long = 0
        Public ReadOnly Property GUID As Long
            Get
                Return Me._GUID
            End Get
        End Property

        ''' <summary>
        ''' Expected to be a Tariff or Group; CheckRefresh reads LastRefresh from it and refreshes
        ''' it, not this range.
        ''' </summary>
        Friend _Parent As Object
        Friend API_Parent As API

        ''' <summary>
        ''' New IPv4 Range
        ''' </summary>
        ''' <param name="GUID_">9999+ or nothing</param>
        Friend Sub New(ByVal FirstIP_ As String, ByVal LastIP_ As String, ByVal GUID_ As Long, ByVal Parent_ As Object, ByVal API_Parent_ As API)
            Me._FirstIP = FirstIP_
            Me._LastIP = LastIP_

            Me._GUID = GUID_
            ' Any GUID below 9999, including 0 passed as "nothing", is replaced by a value built
            ' from GetRandomString with length 15 and the ten digit characters, implicitly
            ' converted to Long.
            If Me._GUID < 9999 Then Me._GUID = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})

            Me._Parent = Parent_
            Me.API_Parent = API_Parent_
        End Sub

        Private Sub CheckRefresh()
            ' The Nothing check is needed because the public two-argument constructor leaves
            ' API_Parent unset; such a range never refreshes and its setters skip the API call.
            If IsNothing(Me.API_Parent) = False AndAlso Me.API_Parent.AutoUpdate = True Then
                Dim LastRefresh As DateTime

                If TypeOf Me._Parent Is Tariff Then
                    LastRefresh = DirectCast(Me._Parent, Tariff).LastRefresh
                ElseIf TypeOf Me._Parent Is Group Then
                    LastRefresh = DirectCast(Me._Parent, Group).LastRefresh
                End If

                If LastRefresh > Now Then LastRefresh = Nothing
                If (Now - LastRefresh).TotalSeconds > Me.API_Parent.AutoUpdateInterval Then
                    Me.API_Parent.RefreshMe(Me._Parent)
                End If
            End If

        End Sub

        Private _FirstIP As String = ""
        Public Property FirstIP() As String
            Get
                Me.CheckRefresh()
                Return Me._FirstIP
            End Get
            Set(ByVal value As String)
                If CheckIP(value, False) = False Then Throw New Exception("Bad IP!")
                If ConvertIPtoLong(value) < ConvertIPtoLong(Me._LastIP) = False Then Throw New Exception("First IP cannot be greater than last IP!")

                If IsNothing(Me.API_Parent) = False Then
                    Dim temp As Boolean = Me.API_Parent.SetRangeData(Me, RangeParamType.FirstIP, value)
                    If temp = True Then
                        Me.CheckRefresh()
                    End If
                End If
                ' Assigned after the API call whatever it returned; only the two validation checks
                ' above can prevent the change.
                Me._FirstIP = value
            End Set
        End Property

        Private _LastIP As String = ""
        Public Property LastIP() As String
            Get
                Me.CheckRefresh()
                Return Me._LastIP
            End Get
            Set(ByVal value As String)
                If CheckIP(value, False) = False Then Throw New Exception("Bad IP!")
                ' Mirror of the FirstIP rule: the new last address must be strictly above FirstIP,
                ' so a range cannot shrink to a single address through these setters.
                If ConvertIPtoLong(value) > ConvertIPtoLong(Me._FirstIP) = False Then Throw New Exception("Last IP cannot be less than first IP!")

                If IsNothing(Me.API_Parent) = False Then
                    Dim temp As Boolean = Me.API_Parent.SetRangeData(Me, RangeParamType.LastIP, value)
                    If temp = True Then
                        Me.CheckRefresh()
                    End If
                End If
                Me._LastIP = value
            End Set
        End Property

        ''' <summary>
        ''' Creates a detached range: GUID stays 0 and there is no parent or API, so it is purely a
        ''' local value.
        ''' </summary>
        Sub New(ByVal FirstIP_ As String, ByVal LastIP_ As String)
            Me._FirstIP = FirstIP_
            Me._LastIP = LastIP_
        End Sub

        Public ReadOnly Property IPs() As ReadOnlyCollection(Of String)
            Get
                Me.CheckRefresh()
                Dim Adresses As New List(Of String)
                ' Split returns a new array, so the resets of FirstSplit further down never alter
                ' _FirstIP.
                Dim FirstSplit As String() = Split(Me._FirstIP, ".")
                Dim EndSplit As String() = Split(Me._LastIP, ".")
                Dim I As Integer = 0

                ' Anything that does not have four parts yields an empty collection rather than an
                ' error.
                If FirstSplit.Length < 4 Or EndSplit.Length < 4 Then Return Adresses.AsReadOnly

                For I = 0 To 3
                    ' Any octet outside 0–255 in either bound also yields an empty collection.
                    If FirstSplit(I) < 0 Or FirstSplit(I) > 255 Or EndSplit(I) < 0 Or EndSplit(I) > 255 Then Return Adresses.AsReadOnly
                Next

                ' The end octets as numbers, used below to tell whether the loops are still on the
                ' final prefix.
                Dim EndIPval As Byte() = {EndSplit(0), EndSplit(1), EndSplit(2), EndSplit(3)}

                ' Short counters are needed because a counter must step past 255 to end a loop
                ' running to 255; a Byte counter would overflow instead.
                For FirstSplitPart1 As Short = FirstSplit(0) To EndSplit(0)
                    Dim p1End As Byte = EndSplit(1)
                    ' Only while the first octet equals the end address's first octet does the
                    ' second octet stop at the end value; otherwise it runs to 255.
                    If FirstSplitPart1 <> EndIPval(0) Then p1End = 255
                    For FirstSplitPart2 As Short = FirstSplit(1) To p1End
                        Dim p2End As Byte = EndSplit(2)
                        ' The third octet is bounded by the end value only when both higher octets
                        ' match the end address; otherwise it runs to 255.
                        If FirstSplitPart1 <> EndIPval(0) Or FirstSplitPart2 <> EndIPval(1) Then p2End = 255
                        For FirstSplitPart3 As Short = FirstSplit(2) To p2End
                            Dim p3End As Byte = EndSplit(3)
                            ' The same rule one level down: the last octet stops at the end value
                            ' only on the final /24 prefix.
                            If FirstSplitPart1 <> EndIPval(0) Or FirstSplitPart2 <> EndIPval(1) Or FirstSplitPart3 <> EndIPval(2) Then p3End = 255
                            For FirstSplitPart4 As Short = FirstSplit(3) To p3End
                                ' Network-style .0 addresses are left out of the result.
                                If FirstSplitPart4 = 0 Then Continue For
                                If FirstSplitPart4 = 1 Then Continue For 'In most cases this is gateway adress
                                Adresses.Add(FirstSplitPart1 & "." & FirstSplitPart2 & "." & FirstSplitPart3 & "." & FirstSplitPart4)
                            Next
                            FirstSplit(3) = 0 'Reset value
                        Next
                        FirstSplit(2) = 0 'Reset value
                    Next
                    FirstSplit(1) = 0 'Reset value
                Next

                Return Adresses.AsReadOnly
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One scheduled SMS entry held by the API; every setter writes through SetSMSSchedulerParam
    ''' before the cached field changes.
    ''' </summary>
    Public Class SMSscheduler

        ''' <summary>
        ''' Starts at construction time; CheckRefresh compares against it to decide whether the
        ''' cached values are stale.
        ''' </summary>
        Friend LastRefresh As DateTime = [Now]

        Friend _Phone As String = ""
        Friend _OnlyToMessangers As Boolean
        Friend _SMSText As String = ""
        Friend _Client As String = ""
        Friend _SendTime As DateTime = Nothing
        Friend _IgnoreQuietTime As Boolean = False
        Friend _SendErrorsCount As Integer = 0
        Friend _SendError As Boolean

        ''' <summary>
        ''' Unlike the range and RADIUS types, this object refreshes itself using its own
        ''' LastRefresh; a future timestamp is reset so the next read refreshes.
        ''' </summary>
        Private Sub CheckRefresh()
            If Me.API_Parent.AutoUpdate = True Then
                If LastRefresh > Now Then LastRefresh = Nothing
                If ([Now] - LastRefresh).TotalSeconds > Me.API_Parent.AutoUpdateInterval Then
                    Me.API_Parent.RefreshMe(Me)
                End If
            End If
        End Sub

        Public Property Phone() As String
            Get
                Me.CheckRefresh()
                Return Me._Phone
            End Get
            Set(ByVal value As String)
                ' The cached field changes only when the API reports success; on False the old
                ' value stays and no error is raised.
                Dim temp As Boolean = Me.API_Parent.SetSMSSchedulerParam(Me, SMS_SchedulerParams.Phone, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Phone = value
                End If
            End Set
        End Property

        Public Property OnlyToMessangers() As Boolean
            Get
                Me.CheckRefresh()
                Return Me._OnlyToMessangers
            End Get
            Set(ByVal value As Boolean)
                Dim temp As Boolean = Me.API_Parent.SetSMSSchedulerParam(Me, SMS_SchedulerParams.OnlyToMessangers, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._OnlyToMessangers = value
                End If
            End Set
        End Property

        Public Property SMSText() As String
            Get
                Me.CheckRefresh()
                Return Me._SMSText
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetSMSSchedulerParam(Me, SMS_SchedulerParams.SMSText, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._SMSText = value
                End If
            End Set
        End Property

        Public Property Client() As String
            Get
                Me.CheckRefresh()
                Return Me._Client
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetSMSSchedulerParam(Me, SMS_SchedulerParams.Client, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Client = value
                End If
            End Set
        End Property

        Public Property SendTime() As DateTime
            Get
                Me.CheckRefresh()
                Return Me._SendTime
            End Get
            Set(ByVal value As DateTime)
                Dim temp As Boolean = Me.API_Parent.SetSMSSchedulerParam(Me, SMS_SchedulerParams.SendTime, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._SendTime = value
                End If
            End Set
        End Property

        Public Property IgnoreQuietTime() As Boolean
            Get
                Me.CheckRefresh()
                Return Me._IgnoreQuietTime
            End Get
            Set(ByVal value As Boolean)
                Dim temp As Boolean = Me.API_Parent.SetSMSSchedulerParam(Me, SMS_SchedulerParams.IgnoreQuietTime, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._IgnoreQuietTime = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Declared without a type, so callers receive it as Object; there is no setter because the
        ''' count is read from the API.
        ''' </summary>
        Public ReadOnly Property SendErrorsCount()
            Get
                Me.CheckRefresh()
                Return Me._SendErrorsCount
            End Get
        End Property

        ''' <summary>
        ''' Forces RefreshMe immediately, ignoring AutoUpdate and the interval.
        ''' </summary>
        Public Sub Update()
            Me.API_Parent.RefreshMe(Me)
        End Sub

        Friend _GUID As Long = 0
        Public ReadOnly Property GUID As Long
            Get
                Return Me._GUID
            End Get
        End Property

        Friend API_Parent As API

        ''' <summary>
        ''' The parameter _GUID shadows the field of the same name, which is why the assignment
        ''' below needs Me. to reach the field.
        ''' </summary>
        Friend Sub New(ByVal _GUID As Long, ByVal Text_ As String, ByVal Client_ As String, ByVal SendTime_ As DateTime, ByVal IgnoreQuietTime_ As Boolean, _
                       ByVal SendErrorsCount_ As Integer, ByVal IsError_ As Boolean, ByVal Parent_API_ As API, ByVal Phone_ As String, _
                       ByVal OnlyToMessangers_ As Boolean)

            Me._SMSText = Text_
            Me._Client = Client_
            Me._SendTime = SendTime_
            Me._IgnoreQuietTime = IgnoreQuietTime_
            Me._GUID = _GUID
            Me._SendErrorsCount = SendErrorsCount_
            Me._SendError = IsError_
            Me.API_Parent = Parent_API_
            Me._Phone = Phone_
            Me._OnlyToMessangers = OnlyToMessangers_
        End Sub

        Public Function Remove() As Boolean
            Return Me.API_Parent.RemoveSMS(Me)
        End Function
    End Class

    ''' <summary>
    ''' Cached view of a MikroTik router record, with its interfaces, PPP profiles and DHCP server
    ''' names; writes go through SetMikroTikParam.
    ''' </summary>
    Public Class MikroTik

        ''' <summary>
        ''' Per-object refresh timestamp, set to the creation time and checked by CheckRefresh
        ''' against AutoUpdateInterval.
        ''' </summary>
        Friend LastRefresh As DateTime = [Now]

        Private _GUID As Long = 0
        Public ReadOnly Property GUID As Long
            Get
                Return Me._GUID
            End Get
        End Property

        Private Sub CheckRefresh()
            If Me.API_Parent.AutoUpdate = True Then
                If LastRefresh > Now Then LastRefresh = Nothing
                If ([Now] - LastRefresh).TotalSeconds > Me.API_Parent.AutoUpdateInterval Then
                    Me.API_Parent.RefreshMe(Me)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Not a constructor parameter, so it stays empty unless assigned elsewhere.
        ''' </summary>
        Friend _Name As String = ""
        Public Property Name() As String
            Get
                Me.CheckRefresh()
                Return Me._Name
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.Name, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Name = value
                End If
            End Set
        End Property

        Friend _IP As String = ""
        Public Property IP() As String
            Get
                Me.CheckRefresh()
                Return Me._IP
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.IP, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._IP = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Defaults to 23 but is always overwritten by the constructor's Port_ argument.
        ''' </summary>
        Friend _Port As Integer = 23
        Public Property Port() As Integer
            Get
                Me.CheckRefresh()
                Return Me._Port
            End Get
            Set(ByVal value As Integer)
                ' As with the other setters, the cached value is updated only when
                ' SetMikroTikParam returns True.
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.Port, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Port = value
                End If
            End Set
        End Property

        Friend _Login As String = ""
        Public Property Login() As String
            Get
                Me.CheckRefresh()
                Return Me._Login
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.Login, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Login = value
                End If
            End Set
        End Property

        Friend _Password As String = ""
        Public Property Password() As String
            Get
                Me.CheckRefresh()
                Return Me._Password
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.Password, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Password = value
                End If
            End Set
        End Property

        Friend _Enabled As Boolean
        Public Property Enabled() As Boolean
            Get
                Me.CheckRefresh()
                Return Me._Enabled
            End Get
            Set(ByVal value As Boolean)
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.Enabled, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Enabled = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Read-only; it is set only through the constructor or direct Friend access.
        ''' </summary>
        Friend _Connected As Boolean
        Public ReadOnly Property Connected As Boolean
            Get
                Me.CheckRefresh()
                Return Me._Connected
            End Get
        End Property

        Friend _LocationInfo As String
        Public Property LocationInfo() As String
            Get
                Me.CheckRefresh()
                Return Me._LocationInfo
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.LocationInfo, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._LocationInfo = value
                End If
            End Set
        End Property

        Friend _Comment As String = ""
        Public Property Comment() As String
            Get
                Me.CheckRefresh()
                Return Me._Comment
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.API_Parent.SetMikroTikParam(Me, MikroTikParams.Comment, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._Comment = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter wraps this list without copying, so later changes to the list appear through
        ''' the returned collection.
        ''' </summary>
        Friend _Interfaces As List(Of LANInterface)
        Public ReadOnly Property Interfaces() As ReadOnlyCollection(Of LANInterface)
            Get
                Me.CheckRefresh()
                Return Me._Interfaces.AsReadOnly
            End Get
        End Property

        Friend _PPPprofiles As List(Of String)
        Public ReadOnly Property PPPprofiles() As ReadOnlyCollection(Of String)
            Get
                Me.CheckRefresh()
                Return Me._PPPprofiles.AsReadOnly
            End Get
        End Property

        Friend _DHCPservers As List(Of String)
        Public ReadOnly Property DHCPservers() As ReadOnlyCollection(Of String)
            Get
                Me.CheckRefresh()
                Return Me._DHCPservers.AsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' A public field wrapping the list passed to the constructor; it can be replaced by any
        ''' caller and is not refreshed by CheckRefresh.
        ''' </summary>
        Public LinkedObjects As ReadOnlyCollection(Of Long)

        ''' <summary>
        ''' Forces a refresh now, regardless of AutoUpdate or how recently the data was loaded.
        ''' </summary>
        Public Sub Update()
            Me.API_Parent.RefreshMe(Me)
        End Sub

        ''' <summary>
        ''' Do not use this method to create a new MikroTik!
        ''' </summary>
        Friend Sub New(ByVal GUID_ As Long, ByVal Enabled_ As Boolean, ByVal IP_ As String, ByVal Port_ As Integer, ByVal Login_ As String, ByVal Password_ As String, ByVal Comment_ As String, ByVal Interfaces_ As List(Of LANInterface), ByVal Connected_ As Boolean, ByVal PPPprofiles_ As List(Of String), ByVal DHCPservers_ As List(Of String), ByVal Parent_API_ As API, ByVal LinkedObjects_ As List(Of Long), ByVal LocationInfo_ As String)
            Me._GUID = GUID_
            Me._IP = IP_
            Me._Port = Port_
            Me._Login = Login_
            Me._Password = Password_
            Me._Enabled = Enabled_
            Me._Comment = Comment_
            Me._Interfaces = Interfaces_
            Me._Connected = Connected_
            Me._PPPprofiles = PPPprofiles_
            Me._DHCPservers = DHCPservers_
            Me.API_Parent = Parent_API_
            ' AsReadOnly wraps LinkedObjects_ rather than copying it, so the caller's list still
            ' controls the contents.
            Me.LinkedObjects = LinkedObjects_.AsReadOnly
            Me._LocationInfo = LocationInfo_
        End Sub

        Friend API_Parent As API

    End Class

    ''' <summary>
    ''' A named pool of IP ranges; name and white-IP flag are written through SetPoolData, and
    ''' ranges are added through the API and then reloaded.
    ''' </summary>
    Public Class IPPool

        Friend LastRefresh As DateTime = [Now]

        Private Sub CheckRefresh()
            If Me.Parent_API.AutoUpdate = True Then
                If LastRefresh > Now Then LastRefresh = Nothing
                If ([Now] - LastRefresh).TotalSeconds > Me.Parent_API.AutoUpdateInterval Then
                    Me.Parent_API.RefreshMe(Me)
                End If
            End If
        End Sub

        Friend _PoolName As String = ""
        Public Property PoolName() As String
            Get
                Me.CheckRefresh()
                Return Me._PoolName
            End Get
            Set(ByVal value As String)
                Dim temp As Boolean = Me.Parent_API.SetPoolData(Me, PoolParamsInfo.Name, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._PoolName = value
                    ' PoolNameUP is kept as an upper-case copy of the name, updated here and in
                    ' the constructor only after a successful write.
                    Me.PoolNameUP = value.ToUpper
                End If
            End Set
        End Property
        ''' <summary>
        ''' Upper-case copy of PoolName; any code that assigns _PoolName directly must also update
        ''' this to keep the two in step.
        ''' </summary>
        Friend PoolNameUP As String = ""

        Friend _IsWhitePool As Boolean = False
        Public Property IsWhitePool() As Boolean
            Get
                Me.CheckRefresh()
                Return Me._IsWhitePool
            End Get
            Set(ByVal value As Boolean)
                Dim temp As Boolean = Me.Parent_API.SetPoolData(Me, PoolParamsInfo.IsWhiteIP, value)
                If temp = True Then
                    Me.CheckRefresh()
                    Me._IsWhitePool = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Passes both bounds as a two-element array under PoolParamsInfo.AddRange. The local
        ''' Ranges collection is not edited here; it changes only if the forced RefreshMe replaces
        ''' it.
        ''' </summary>
        Public Function AddIPrange(ByVal FirstIP As String, ByVal EndIP As String) As Boolean
            Dim temp As Boolean = Me.Parent_API.SetPoolData(Me, PoolParamsInfo.AddRange, {FirstIP, EndIP})
            If temp = True Then
                Me.Parent_API.RefreshMe(Me)
            End If
            Return temp
        End Function

        Friend _GUID As Long = 0
        Public ReadOnly Property GUID As Long
            Get
                Return Me._GUID
            End Get
        End Property

        ''' <summary>
        ''' A read-only wrapper over the list given to the constructor, so Ranges cannot be changed
        ''' through this property.
        ''' </summary>
        Friend _Ranges As ReadOnlyCollection(Of IPRange)
        Public ReadOnly Property Ranges() As ReadOnlyCollection(Of IPRange)
            Get
                Me.CheckRefresh()
                Return Me._Ranges
            End Get
        End Property

        Friend Parent_API As API

        Friend Sub New(ByVal PoolName_ As String, ByVal Ranges_ As List(Of IPRange), ByVal GUID_ As Long, ByVal Parent_API_ As API, ByVal IsWhitePool_ As Boolean)
            Me._PoolName = PoolName_
            Me.PoolNameUP = PoolName_.ToUpper()
            Me._Ranges = Ranges_.AsReadOnly
            Me._GUID = GUID_
            Me.Parent_API = Parent_API_
            Me._IsWhitePool = IsWhitePool_
        End Sub

        Public Sub Update()
            Me.Parent_API.RefreshMe(Me)
        End Sub

    End Class

    ''' <summary>
    ''' One network interface of a MikroTik, with fixed and time-varying speed limits; all its
    ''' properties are read-only and change only through refresh.
    ''' </summary>
    Public Class LANInterface

        Friend LastRefresh As DateTime = [Now]

        Friend Sub New(ByVal Name_ As String, ByVal InputSpeedLimit_ As Long, ByVal OutputSpeedLimit_ As Long, ByVal IsWAN_ As Boolean, ByVal IsVisible_ As Boolean, ByVal UseTimeVaryingSpeedLimits_ As Boolean, ByVal GUID_ As Long, _
                       ByVal ParentMikroTik_ As MikroTik, ByVal GatewayOption_ As InterfaceGetewayType, ByVal GetewayIP_ As String, ByVal Parent_API_ As API)
            Me._Name = Name_
            Me._InputSpeedLimit = InputSpeedLimit_
            Me._OutputSpeedLimit = OutputSpeedLimit_
            Me._IsWAN = IsWAN_
            Me._IsVisible = IsVisible_
            Me._UseTimeVaryingSpeedLimits = UseTimeVaryingSpeedLimits_
            Me._ParentMikroTik = ParentMikroTik_
            Me._GUID = GUID_
            ' Same GUID rule as IPRange: values below 9999 are replaced by one built from
            ' GetRandomString with length 15 and the ten digit characters.
            If Me._GUID < 9999 Then Me._GUID = GetRandomString(15, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            Me._GatewayOption = GatewayOption_
            Me._GetewayIP = GetewayIP_
            Me.Parent_API = Parent_API_
        End Sub

        ''' <summary>
        ''' Uses this interface's own LastRefresh; nested SpeedAndTimeInterval objects also read and
        ''' reset this same timestamp.
        ''' </summary>
        Private Sub CheckRefresh()
            If Me.Parent_API.AutoUpdate = True Then
                If LastRefresh > Now Then LastRefresh = Nothing
                If ([Now] - LastRefresh).TotalSeconds > Me.Parent_API.AutoUpdateInterval Then
                    Me.Parent_API.RefreshMe(Me)
                End If
            End If
        End Sub

        Friend _Name As String = ""
        Public ReadOnly Property Name() As String
            Get
                Me.CheckRefresh()
                Return Me._Name
            End Get
        End Property

        Friend _IsWAN As Boolean
        Public ReadOnly Property IsWAN() As Boolean
            Get
                Me.CheckRefresh()
                Return Me._IsWAN
            End Get
        End Property

        Friend _GatewayOption As InterfaceGetewayType
        Public ReadOnly Property GatewayOption() As InterfaceGetewayType
            Get
                Me.CheckRefresh()
                Return Me._GatewayOption
            End Get
        End Property

        Friend _GetewayIP As String = ""
        ''' <summary>
        ''' Declared without a type, so callers receive the gateway address as Object.
        ''' </summary>
        Public ReadOnly Property GetewayIP()
            Get
                Me.CheckRefresh()
                Return Me._GetewayIP
            End Get
        End Property

        Friend _GUID As Long = 0
        Public ReadOnly Property GUID As Long
            Get
                Return Me._GUID
            End Get
        End Property

        ''' <summary>
        ''' A public field, so callers can change the flag directly without going through the API.
        ''' </summary>
        Public _UseTimeVaryingSpeedLimits As Boolean
        Public ReadOnly Property UseTimeVaryingSpeedLimits() As Boolean
            Get
                Me.CheckRefresh()
                Return Me._UseTimeVaryingSpeedLimits
            End Get
        End Property

        ''' <summary>
        ''' Starts as an empty list rather than Nothing, so SpeedAndTimeIntervals can be read before
        ''' any interval is loaded.
        ''' </summary>
        Friend _SpeedAndTimeIntervals As New List(Of SpeedAndTimeInterval)
        Public ReadOnly Property SpeedAndTimeIntervals() As ReadOnlyCollection(Of SpeedAndTimeInterval)
            Get
                Me.CheckRefresh()
                Return Me._SpeedAndTimeIntervals.AsReadOnly
            End Get
        End Property

        Friend _IsVisible As Boolean
        Friend ReadOnly Property IsVisible() As Boolean
            Get
                Me.CheckRefresh()
                Return Me._IsVisible
            End Get
        End Property

        Friend _InputSpeedLimit As Long = 0
        Public ReadOnly Property InputSpeedLimit() As Long
            Get
                Me.CheckRefresh()
                Return Me._InputSpeedLimit
            End Get
        End Property

        Friend _OutputSpeedLimit As Long = 0
        Public ReadOnly Property OutputSpeedLimit() As Long
            Get
                Me.CheckRefresh()
                Return Me._OutputSpeedLimit
            End Get
        End Property

        Public Sub Update()
            Me.Parent_API.RefreshMe(Me)
        End Sub

        Public Function AddSpeedAndTimeInterval(ByVal StartHour_ As Integer, ByVal EndHour_ As Integer, ByVal InputSpeedLimit_ As Long, ByVal OutputSpeedLimit_ As Long, ByVal Priority_ As Integer, ByVal Comment_ As String, ByVal Access_ As Boolean, ByVal Day_ As Integer) As Boolean
            ' Goes through the parent MikroTik's API_Parent, not Parent_API, so _ParentMikroTik
            ' must be set. The eight values are packed into the array in the order StartHour,
            ' EndHour, input limit, output limit, priority, comment, access, day, and Nothing
            ' marks that no existing interval is targeted.
            Dim temp As Boolean = Me._ParentMikroTik.API_Parent.SetSpeedAndTimeInterval4(Me._ParentMikroTik.GUID, Me._GUID, Nothing, SpeedAndTimeIntervalType.AddInterval, {StartHour_, EndHour_, InputSpeedLimit_, OutputSpeedLimit_, Priority_, Comment_, Access_, Day_})
            If temp = True Then
                ' On success the parent router is refreshed first and then this interface, so both
                ' pick up the new interval.
                Me._ParentMikroTik.API_Parent.RefreshMe(Me._ParentMikroTik)
                Me.Update()
            End If
            Return temp
        End Function

        Friend _ParentMikroTik As MikroTik
        Public ReadOnly Property ParentMikroTik() As MikroTik
            Get
                Me.CheckRefresh()
                Return Me._ParentMikroTik
            End Get
        End Property

        Friend Parent_API As API

        ''' <summary>
        ''' One time window with its own speed limits and priority for a LANInterface; it has no
        ''' timestamp and relies on its parent interface for freshness.
        ''' </summary>
        Public Class SpeedAndTimeInterval

            Friend _GUID As Long = 0
            Public ReadOnly Property GUID As Long
                Get
                    Return Me._GUID
                End Get
            End Property

            Friend _StartHour As Integer = 0
            Public ReadOnly Property StartHour() As Integer
                Get
                    Me.CheckRefresh()
                    Return Me._StartHour
                End Get
            End Property

            Friend _EndHour As Integer = 0
            Public ReadOnly Property EndHour() As Integer
                Get
                    Me.CheckRefresh()
                    Return Me._EndHour
                End Get
            End Property

            Friend _InputSpeedLimit As Long
            Public ReadOnly Property InputSpeedLimit() As Long
                Get
                    Me.CheckRefresh()
                    Return Me._InputSpeedLimit
                End Get
            End Property

            Friend _OutputSpeedLimit As Long
            Public ReadOnly Property OutputSpeedLimit() As Long
                Get
                    Me.CheckRefresh()
                    Return Me._OutputSpeedLimit
                End Get
            End Property

            Friend _Priority As Integer
            Public ReadOnly Property Priority() As Integer
                Get
                    Me.CheckRefresh()
                    Return Me._Priority
                End Get
            End Property

            Friend _Comment As String = ""
            Public ReadOnly Property Comment() As String
                Get
                    Me.CheckRefresh()
                    Return Me._Comment
                End Get
            End Property

            Friend _DayOfWeek As DayOfWeekType
            Public ReadOnly Property DayOfWeek() As DayOfWeekType
                Get
                    Me.CheckRefresh()
                    Return Me._DayOfWeek
                End Get
            End Property

            Friend _Parent As LANInterface

            ''' <summary>
            ''' Reads and may reset the parent interface's LastRefresh, but passes this interval to
            ''' RefreshMe, so the parent's timestamp decides when the interval reloads.
            ''' </summary>
            Private Sub CheckRefresh()
                If Me._Parent.Parent_API.AutoUpdate = True Then
                    If Me._Parent.LastRefresh > Now Then Me._Parent.LastRefresh = Nothing
                    If ([Now] - Me._Parent.LastRefresh).TotalSeconds > Me._Parent.Parent_API.AutoUpdateInterval Then
                        Me._Parent.Parent_API.RefreshMe(Me)
                    End If
                End If
            End Sub

            Public Function Remove() As Boolean
                ' Identifies the interval by the router GUID, the interface GUID and this object,
                ' with no extra data; on success the parent interface is refreshed so its interval
                ' list is reloaded.
                Dim temp As Boolean = Me._Parent.Parent_API.SetSpeedAndTimeInterval4(Me._Parent._ParentMikroTik.GUID, Me._Parent._GUID, Me, SpeedAndTimeIntervalType.RemoveInterval, Nothing)
                If temp = True Then
                    Me._Parent.Parent_API.RefreshMe(Me._Parent)
                End If
                Return temp
            End Function

            Public Sub Update()
                Me._Parent.Parent_API.RefreshMe(Me)
            End Sub

            ''' <summary>
            ''' Day_ is a DayOfWeek value stored in a DayOfWeekType field through conversion.
            ''' </summary>
            Friend Sub New(ByVal Parent_ As LANInterface, ByVal GUID_ As Long, ByVal StartHour_ As Integer, ByVal EndHour_ As Integer, ByVal InputSpeedLimit_ As Long, ByVal OutputSpeedLimit_ As Long, ByVal Priority_ As Integer, ByVal Comment_ As String, ByVal Access_ As Boolean, ByVal Day_ As DayOfWeek)
                Me._Parent = Parent_
                Me._GUID = GUID_
                Me._InputSpeedLimit = InputSpeedLimit_
                Me._OutputSpeedLimit = OutputSpeedLimit_
                Me._Priority = Priority_
                Me._Comment = Comment_
                Me._StartHour = StartHour_
                Me._EndHour = EndHour_
                Me._DayOfWeek = Day_
            End Sub

        End Class

    End Class


    Partial Public Class TelnetConnection

        Friend _Enabled As Boolean

        ''' <summary>
        ''' Back-reference to the owning API, matching how the other types here route their calls.
        ''' </summary>
        Friend API_Parent As API

    End Class

#End Region

End Class
