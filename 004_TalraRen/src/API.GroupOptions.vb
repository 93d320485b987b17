' Exposes a group's automation and option settings as properties. Each getter calls the group's
' CheckRefresh and returns a cached field. Each setter sends the new value through the parent
' API's SetGroupData, keyed by the group id, a settings class (Automatization or Options) and a
' setting code, and updates the cached field only when that call reports success. Object-valued
' settings (pools, interfaces, the telnet connection) are sent as their GUID, with Nothing sent as
' 0. The auto-add IP ranges and the RADIUS attributes are exposed read-only and are changed only
' through add and remove methods that call the API and then reload the group. Both classes reach
' the API and the group id through _Parent, the owning Group.
Imports TalraRen.Tarifi.Tarifa
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Partial Public Class API
    Partial Public Class Group
        Partial Public Class AutomatizationInfo

            ''' <summary>
            ''' Set only from the constructor's AutoAddClientsOnlyOnCreate_ argument; no property in
            ''' this file reads or writes it.
            ''' </summary>
            Private _AutoAddClientsOnlyOnCreate As Boolean = False
#Region "Automatizaion"
            ''' <summary>
            ''' Filled from the constructor's UseScripts_ argument.
            ''' </summary>
            Private _UseScripts As Boolean = False

            ''' <summary>
            ''' Cached telnet settings, loaded by the constructor and changed afterwards only by the
            ''' setters below once the API accepts the write.
            ''' </summary>
            Private _UseTelnets As Boolean = False
            Private _TelnetOnCommands As String = ""
            Private _TelnetOffCommands As String = ""

            ''' <summary>
            ''' The setter pattern used throughout: the local field is assigned only when
            ''' SetGroupData returns True, so a refused write leaves the old cached value in place.
            ''' CheckRefresh runs before the assignment, so the new value is the last thing written
            ''' to the field.
            ''' </summary>
            Public Property UseTelnets As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseTelnets
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.UseTelnets, value) Then
                        _Parent.CheckRefresh()
                        _UseTelnets = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Command text is passed to SetGroupData as given; Nothing is not turned into an empty
            ''' string here.
            ''' </summary>
            Public Property TelnetOnCommands As String
                Get
                    _Parent.CheckRefresh()
                    Return _TelnetOnCommands
                End Get
                Set(ByVal value As String)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.TelnetOnCommands, value) Then
                        _Parent.CheckRefresh()
                        _TelnetOnCommands = value
                    End If
                End Set
            End Property
            Public Property TelnetOffCommands As String
                Get
                    _Parent.CheckRefresh()
                    Return _TelnetOffCommands
                End Get
                Set(ByVal value As String)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.TelnetOffCommands, value) Then
                        _Parent.CheckRefresh()
                        _TelnetOffCommands = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' The stored object is whatever the caller passes, but only its GUID travels to the
            ''' API.
            ''' </summary>
            Public Property TelnetConnection As TelnetConnection
                Get
                    _Parent.CheckRefresh()
                    Return _TelnetConnection
                End Get
                Set(ByVal value As TelnetConnection)
                    ' A Nothing connection is sent as 0, so clearing the link and accepting it
                    ' caches Nothing locally.
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.TelnetConnection, If(IsNothing(value), 0, value.GUID)) Then
                        _Parent.CheckRefresh()
                        _TelnetConnection = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Flag loaded from the constructor's AutoAddClients_ argument and then changed only
            ''' through the property below.
            ''' </summary>
            Private _AutoAddClients As Boolean = False
            Public Property AutoAddClients As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _AutoAddClients
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.AutoAddClients, value) Then
                        _Parent.CheckRefresh()
                        _AutoAddClients = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Returns a read-only wrapper over the cached range list, so callers cannot add or
            ''' remove ranges directly and must use AddAutoAddClientsRange and
            ''' RemoveAutoAddClientsRange, which also tell the API.
            ''' </summary>
            Public ReadOnly Property AutoAddRanges As ReadOnlyCollection(Of IPRange)
                Get
                    _Parent.CheckRefresh()
                    Return _AutoAddRanges.AsReadOnly
                End Get
            End Property
            ''' <summary>
            ''' Validates both addresses, sends the range to the API as one string, and returns a
            ''' new IPRange carrying the id the API returned. It throws on malformed input and
            ''' returns Nothing when the API refuses the range.
            ''' </summary>
            Public Function AddAutoAddClientsRange(FirstIP As String, LastIP As String) As IPRange
                ' Both addresses are checked before either is reported, but the first-IP error is
                ' thrown first when both are bad.
                Dim FirstIPcorect = CheckIP(FirstIP)
                Dim LastIPcorect = CheckIP(LastIP)
                If FirstIPcorect = False Then Throw New Exception("Bad first IP!")
                If LastIPcorect = False Then Throw New Exception("Bad last IP!")
                If FirstIPcorect = True And LastIPcorect = True Then
                    ' Equal addresses pass, since only a strictly greater first value throws, so a
                    ' range can hold a single address. Both addresses are already known valid
                    ' here, because a bad one has thrown on the lines above.
                    If ConvertIPtoLong(FirstIP) > ConvertIPtoLong(LastIP) Then Throw New Exception("First IP cannot be greater than last IP!")
                End If

                Dim _GUID = _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.Add_AutoAddRanges, FirstIP & LimiterForAddCommads & LastIP)
                ' The group is refreshed only when the returned id is above DefLimit; any other
                ' reply is a refused range, and no range is returned.
                If _GUID > DefLimit Then
                    ' Reloads the whole group so the cached range list includes the new range; the
                    ' returned IPRange object is built separately below.
                    _Parent.API_Parent.RefreshMe(_Parent)
                Else
                    Return Nothing
                End If
                ' The returned IPRange is a fresh object, not the instance that RefreshMe placed
                ' in the cached list.
                Return New IPRange(FirstIP, LastIP, _GUID, _Parent, _Parent.API_Parent)
            End Function

            ''' <summary>
            ''' Removal is keyed only by the range's _GUID, so Range must not be Nothing. The group
            ''' is reloaded only when the API reports success, and that Boolean is passed back to
            ''' the caller.
            ''' </summary>
            Public Function RemoveAutoAddClientsRange(Range As IPRange) As Boolean
                ' Any IPRange with a matching _GUID works here; the object need not be the one
                ' taken from AutoAddRanges.
                Dim result = _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Automatization, GroupAutomatizationSetDataInfo.Remove_AutoAddRanges, Range._GUID)
                If result Then
                    _Parent.API_Parent.RefreshMe(_Parent)
                End If
                Return result
            End Function

            ''' <summary>
            ''' Builds the automation settings from stored values, turning the numeric telnet and
            ''' script ids into objects through the parent API.
            ''' </summary>
            Friend Sub New(UseScripts_ As Boolean, OnScript_ As Long,
               OffScript_ As Long, UseTelnets_ As Boolean, TelnetConnection_ As Long, TelnetOnCommands_ As String, TelnetOffCommands_ As String, AutoAddClients_ As Boolean, AutoAddRanges_ As List(Of IPRange), AutoAddClientsOnlyOnCreate_ As Boolean,
                Group_ As Group)

                ' _Parent must be set first, because every lookup below goes through
                ' _Parent.API_Parent.
                _Parent = Group_
                _UseScripts = UseScripts_
                _UseTelnets = UseTelnets_
                _TelnetOnCommands = TelnetOnCommands_
                _TelnetOffCommands = TelnetOffCommands_

                ' Ids at or below 10000 leave _TelnetConnection at its default. Larger ids are
                ' looked up, except the exact value 77777777777, which takes
                ' GetAnyTelnetConnection instead of a GUID lookup.
                If TelnetConnection_ > 10000L Then
                    ' For example, an id of 50000 goes to FindTelnetIndexFromGUID, while
                    ' 77777777777 never reaches that lookup.
                    If TelnetConnection_ = 77777777777L Then
                        _TelnetConnection = _Parent.API_Parent.GetAnyTelnetConnection
                    Else
                        _TelnetConnection = _Parent.API_Parent.FindTelnetIndexFromGUID(TelnetConnection_)
                    End If
                End If

                ' Script ids follow the same threshold as the telnet id, with no special value; at
                ' 10000 or below the script stays at its default.
                If OnScript_ > 10000L Then
                    _OnScript = _Parent.API_Parent.FindScriptIndexFromGUID(OnScript_)
                End If

                If OffScript_ > 10000L Then
                    _OffScript = _Parent.API_Parent.FindScriptIndexFromGUID(OffScript_)
                End If

                _AutoAddClients = AutoAddClients_
                ' The caller's list is kept by reference, so the read-only view from AutoAddRanges
                ' reflects any later changes to that same list.
                _AutoAddRanges = AutoAddRanges_

                _AutoAddClientsOnlyOnCreate = AutoAddClientsOnlyOnCreate_
            End Sub

#End Region

        End Class
        Partial Public Class OptionsInfo

            ''' <summary>
            ''' Unlike the other getters, this one does not call CheckRefresh, so it returns the
            ''' attribute list as last loaded or added to.
            ''' </summary>
            Public ReadOnly Property RADIUS_Attributes As ReadOnlyCollection(Of RADIUS_Attribute_Info)
                Get
                    Return _RADIUS_Attributes.AsReadOnly
                End Get
            End Property
            ''' <summary>
            ''' Asks the API to add the attribute under a new id and, on success, appends a matching
            ''' RADIUS_Attribute_Info to the local list. A full group reload follows only when the
            ''' API's AutoUpdate is on.
            ''' </summary>
            Public Function AddRADIUSattr(Name As String, Value As String) As Boolean
                ' The id comes from GetRandomString, called with length 7 and the ten digit
                ' characters.
                Dim _GUID = GetRandomString(7, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
                Dim result = _Parent.API_Parent.AddRADIUSattr(_Parent, _GUID, Name, Value)
                ' Nothing is added locally when the API refuses, so the local list never holds an
                ' attribute the API rejected.
                If result = True Then
                    _RADIUS_Attributes.Add(New RADIUS_Attribute_Info(_GUID, Name, Value, _Parent.API_Parent, _Parent))
                    ' With AutoUpdate off, the locally appended entry is the only change until the
                    ' group is next reloaded.
                    If _Parent.API_Parent.AutoUpdate Then
                        _Parent.API_Parent.RefreshMe(_Parent)
                    End If
                End If
                Return result
            End Function

            ''' <summary>
            ''' Written under the setting code ContractPreffix, spelled differently from the
            ''' property name.
            ''' </summary>
            Public Property ContractPrefix As String
                Get
                    _Parent.CheckRefresh()
                    Return _ContractPrefix
                End Get
                Set(ByVal value As String)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.ContractPreffix, value) Then
                        _Parent.CheckRefresh()
                        _ContractPrefix = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' The pool linked to the group; written as setting code LinkedPool.
            ''' </summary>
            Private _IPPool As IPPool
            Public Property IPPool As IPPool
                Get
                    _Parent.CheckRefresh()
                    Return _IPPool
                End Get
                Set(ByVal value As IPPool)
                    ' Only the pool's _GUID is sent; clearing the pool sends 0 and, once accepted,
                    ' caches Nothing.
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.LinkedPool, If(IsNothing(value), 0, value._GUID)) Then
                        _Parent.CheckRefresh()
                        _IPPool = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' The second pool, written under setting code LinkedPool2; IPPool uses LinkedPool.
            ''' </summary>
            Private _IPPoolForPPP As IPPool
            Public Property IPPoolForPPP As IPPool
                Get
                    _Parent.CheckRefresh()
                    Return _IPPoolForPPP
                End Get
                Set(ByVal value As IPPool)
                    ' Same Nothing-to-0 rule as IPPool, under a different setting code.
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.LinkedPool2, If(IsNothing(value), 0, value._GUID)) Then
                        _Parent.CheckRefresh()
                        _IPPoolForPPP = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Profile name written as setting code PPPprofile.
            ''' </summary>
            Public Property PPPprofile As String
                Get
                    _Parent.CheckRefresh()
                    Return _PPPprofile
                End Get
                Set(ByVal value As String)
                    ' Nothing becomes an empty string before the write, so both the API and the
                    ' cached field see "" and the getter never returns Nothing after a successful
                    ' set.
                    If IsNothing(value) Then value = ""
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.PPPprofile, value) Then
                        _Parent.CheckRefresh()
                        _PPPprofile = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Second profile, written under setting code PPPprofile2, with the same
            ''' Nothing-to-empty rule.
            ''' </summary>
            Public Property PPPprofileForStoped As String
                Get
                    _Parent.CheckRefresh()
                    Return _PPPprofileForStoped
                End Get
                Set(ByVal value As String)
                    If IsNothing(value) Then value = ""
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.PPPprofile2, value) Then
                        _Parent.CheckRefresh()
                        _PPPprofileForStoped = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Interface written as setting code LocalInterface, by its _GUID, with Nothing sent as
            ''' 0.
            ''' </summary>
            Private _LocalInterface As LANInterface
            Public Property LocalInterface As LANInterface
                Get
                    _Parent.CheckRefresh()
                    Return _LocalInterface
                End Get
                Set(ByVal value As LANInterface)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.LocalInterface, If(IsNothing(value), 0, value._GUID)) Then
                        _Parent.CheckRefresh()
                        _LocalInterface = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Stored under setting code OutInterface rather than a name matching the property.
            ''' </summary>
            Private _BallancingInterface As LANInterface
            Public Property BallancingInterface As LANInterface
                Get
                    _Parent.CheckRefresh()
                    Return _BallancingInterface
                End Get
                Set(ByVal value As LANInterface)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.OutInterface, If(IsNothing(value), 0, value._GUID)) Then
                        _Parent.CheckRefresh()
                        _BallancingInterface = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Free-text information; the value, Nothing included, is passed to SetGroupData
            ''' unchanged.
            ''' </summary>
            Public Property Information As String
                Get
                    _Parent.CheckRefresh()
                    Return _Information
                End Get
                Set(ByVal value As String)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.Information, If(IsNothing(value), Nothing, value)) Then
                        _Parent.CheckRefresh()
                        _Information = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Boolean options follow the same pattern: the value is sent as a Boolean and cached
            ''' on success.
            ''' </summary>
            Private _NoDHCPandARPForPPP As Boolean
            Public Property NoDHCPandARPForPPP As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _NoDHCPandARPForPPP
                End Get
                Set(ByVal value As Boolean)

                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.NoDHCPandARPForPPP, value) Then
                        _Parent.CheckRefresh()
                        _NoDHCPandARPForPPP = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Written as setting code RemoveBallanceAdressListWhenClientOffline.
            ''' </summary>
            Private _RemoveBallanceAdressListWhenClientOffline As Boolean

            Public Property RemoveBallanceAdressListWhenClientOffline As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _RemoveBallanceAdressListWhenClientOffline
                End Get
                Set(ByVal value As Boolean)

                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.RemoveBallanceAdressListWhenClientOffline, value) Then
                        _Parent.CheckRefresh()
                        _RemoveBallanceAdressListWhenClientOffline = value
                    End If
                End Set
            End Property


            ''' <summary>
            ''' These fields are Friend, so other code in the assembly can fill them directly
            ''' without going through the setters, which would each send a write to the API.
            ''' </summary>
            Friend _GuaranteedSpeed As Single
            Friend _UseGuaranteedSpeed As Boolean

            Friend _GuaranteedSpeedAlgoritm As GuaranteedSpeedAlgoritmType
            Friend _UseTotalSpeed As Boolean
            Friend _TotalSpeedPercent As Single
            Friend _BlockWithoutMikroAgent As Boolean
            Friend _WritePPPGateway As Boolean
            Friend _UseInterfaceSpeedLimit As Boolean
            Friend _InputTrafficWithOutput As Boolean
            Friend _DisablePortWhenClientBlocked As Boolean
            Friend _AutomaticWEBauth As Boolean

            ''' <summary>
            ''' Backing fields for the ACL, DHCP client id and first-MAC flags exposed below.
            ''' </summary>
            Friend _WriteClientsToACL As Boolean
            Friend _WriteDHCPclientID As Boolean
            Friend _GetUsersFirstMAC As Boolean


            ''' <summary>
            ''' Enum-typed queue settings, sent to SetGroupData as enum values.
            ''' </summary>
            Friend _SimpleQueueKind As SimpleQueueKindType
            Friend _SimpleQueueTotalQueueType As SimpleQueueTotalQueueType
            Friend _SyncToUserManager As Boolean
#Region "QoS"

            ''' <summary>
            ''' The speed is passed as a Single, with no range check here; any limits are left to
            ''' SetGroupData.
            ''' </summary>
            Public Property GuaranteedSpeed As Single
                Get
                    _Parent.CheckRefresh()
                    Return _GuaranteedSpeed
                End Get
                Set(ByVal value As Single)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.GuaranteedSpeed, value) Then
                        _Parent.CheckRefresh()
                        _GuaranteedSpeed = value
                    End If
                End Set
            End Property

            Public Property UseGuaranteedSpeed As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseGuaranteedSpeed
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.UseGuaranteedSpeed, value) Then
                        _Parent.CheckRefresh()
                        _UseGuaranteedSpeed = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Enum value passed through as given; no check here that it is a defined member.
            ''' </summary>
            Public Property GuaranteedSpeedAlgoritm As GuaranteedSpeedAlgoritmType
                Get
                    _Parent.CheckRefresh()
                    Return _GuaranteedSpeedAlgoritm
                End Get
                Set(ByVal value As GuaranteedSpeedAlgoritmType)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.GuaranteedSpeedAlgoritm, value) Then
                        _Parent.CheckRefresh()
                        _GuaranteedSpeedAlgoritm = value
                    End If
                End Set
            End Property

            Public Property UseTotalSpeed As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseTotalSpeed
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.UseTotalSpeed, value) Then
                        _Parent.CheckRefresh()
                        _UseTotalSpeed = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Declared without a type, so the property is Object. The value goes to SetGroupData
            ''' as given and is converted to Single when assigned to the field.
            ''' </summary>
            Public Property TotalSpeedPercent
                Get
                    _Parent.CheckRefresh()
                    Return _TotalSpeedPercent
                End Get
                Set(ByVal value)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.TotalSpeedPercent, value) Then
                        _Parent.CheckRefresh()
                        _TotalSpeedPercent = value
                    End If
                End Set
            End Property

#End Region
#Region "flags"
            ''' <summary>
            ''' Flag written under setting code BlockWithoutMikroAgent and cached only after the API
            ''' accepts it.
            ''' </summary>
            Public Property BlockWithoutMikroAgent As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _BlockWithoutMikroAgent
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.BlockWithoutMikroAgent, value) Then
                        _Parent.CheckRefresh()
                        _BlockWithoutMikroAgent = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Backed by _WritePPPGateway.
            ''' </summary>
            Public Property WritePPPGateway As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _WritePPPGateway
                End Get
                Set(ByVal value As Boolean)
                    ' The setting code is WriteGetwayForPPP, spelled differently from the
                    ' property.
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.WriteGetwayForPPP, value) Then
                        _Parent.CheckRefresh()
                        _WritePPPGateway = value
                    End If
                End Set
            End Property
            Public Property UseInterfaceSpeedLimit As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UseInterfaceSpeedLimit
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.UseInterfaceSpeedLimit, value) Then
                        _Parent.CheckRefresh()
                        _UseInterfaceSpeedLimit = value
                    End If
                End Set
            End Property
            Public Property InputTrafficWithOutput As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _InputTrafficWithOutput
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.InputTrafficWithOutput, value) Then
                        _Parent.CheckRefresh()
                        _InputTrafficWithOutput = value
                    End If
                End Set
            End Property
            Public Property DisablePortWhenClientBlocked As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _DisablePortWhenClientBlocked
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.DisablePortWhenClientBlocked, value) Then
                        _Parent.CheckRefresh()
                        _DisablePortWhenClientBlocked = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Flag written under setting code AutomaticWEBauth.
            ''' </summary>
            Public Property AutomaticWEBauth As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _AutomaticWEBauth
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.AutomaticWEBauth, value) Then
                        _Parent.CheckRefresh()
                        _AutomaticWEBauth = value
                    End If
                End Set
            End Property
            Public Property WriteClientsToACL As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _WriteClientsToACL
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.WriteClientsToACL, value) Then
                        _Parent.CheckRefresh()
                        _WriteClientsToACL = value
                    End If
                End Set
            End Property
            Public Property WriteDHCPclientID As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _WriteDHCPclientID
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.WriteDHCPclientID, value) Then
                        _Parent.CheckRefresh()
                        _WriteDHCPclientID = value
                    End If
                End Set
            End Property

            Public Property GetUsersFirstMAC As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _GetUsersFirstMAC
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.GetUsersFirstMAC, value) Then
                        _Parent.CheckRefresh()
                        _GetUsersFirstMAC = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' The server name is sent as given, with no Nothing-to-empty conversion as in
            ''' PPPprofile.
            ''' </summary>
            Public Property DHCPserver As String
                Get
                    _Parent.CheckRefresh()
                    Return _DHCPserver
                End Get
                Set(ByVal value As String)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.DHCPserver, value) Then
                        _Parent.CheckRefresh()
                        _DHCPserver = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Queue kind and total queue type are independent settings with separate codes;
            ''' setting one does not change the other.
            ''' </summary>
            Public Property SimpleQueueKind As SimpleQueueKindType
                Get
                    _Parent.CheckRefresh()
                    Return _SimpleQueueKind
                End Get
                Set(ByVal value As SimpleQueueKindType)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.SimpleQueueKind, value) Then
                        _Parent.CheckRefresh()
                        _SimpleQueueKind = value
                    End If
                End Set
            End Property
            Public Property SimpleQueueTotalQueueType As SimpleQueueTotalQueueType
                Get
                    _Parent.CheckRefresh()
                    Return _SimpleQueueTotalQueueType
                End Get
                Set(ByVal value As SimpleQueueTotalQueueType)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.SimpleQueueTotalQueueType, value) Then
                        _Parent.CheckRefresh()
                        _SimpleQueueTotalQueueType = value
                    End If
                End Set
            End Property
            Public Property SyncToUserManager As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _SyncToUserManager
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.SyncToUserManager, value) Then
                        _Parent.CheckRefresh()
                        _SyncToUserManager = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' User-manager text settings are sent as given, like DHCPserver.
            ''' </summary>
            Public Property UserManagerCustomer As String
                Get
                    _Parent.CheckRefresh()
                    Return _UserManagerCustomer
                End Get
                Set(ByVal value As String)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.UserManagerCustomer, value) Then
                        _Parent.CheckRefresh()
                        _UserManagerCustomer = value
                    End If
                End Set
            End Property
            Public Property UserManagerProfile As String
                Get
                    _Parent.CheckRefresh()
                    Return _UserManagerProfile
                End Get
                Set(ByVal value As String)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.UserManagerProfile, value) Then
                        _Parent.CheckRefresh()
                        _UserManagerProfile = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Written under setting code UserManagerChangeUserState.
            ''' </summary>
            Public Property UserManagerChangeUserState As Boolean
                Get
                    _Parent.CheckRefresh()
                    Return _UserManagerChangeUserState
                End Get
                Set(ByVal value As Boolean)
                    If _Parent.API_Parent.SetGroupData(_Parent._GUID, GroupClassInfo.Options, GroupOptionsSetDataInfo.UserManagerChangeUserState, value) Then
                        _Parent.CheckRefresh()
                        _UserManagerChangeUserState = value
                    End If
                End Set
            End Property
#End Region

            ''' <summary>
            ''' The owning group. Every property and method here uses it for the group id,
            ''' CheckRefresh and the API, so it must be set before any member is used.
            ''' </summary>
            Friend _Parent As Group
        End Class
    End Class

End Class
