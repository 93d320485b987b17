' Keeps one user's runtime state and turns it into router work. Per-router queue and hotspot IDs
' are stored in lists keyed by a connection GUID (TikName) and updated in place. Traffic and
' activity values are computed on demand from Parent.Autorize.IP_MAC, so Parent must be set before
' they are read. Changes such as a newly active router (AddLastActivityTik), a missing MAC
' (CheckReadMAC) or a change of agent state (ConnectedAgent) queue commands per router, through
' DelayedActions3 or Core_Base.AddToActionStack. MonthLimits holds monthly traffic thresholds and
' sums monthly traffic over the same IP/MAC entries.
Imports System.Text.RegularExpressions
Imports MikroBILL.MyCnts
Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization
Imports System.Net.Mail
Imports MikroBILL.Settings
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel

Namespace ZentaLia
Partial Friend Class User
    Implements ICloneable
    Partial Friend Class UserActiveStatus
        Implements ICloneable
        Friend _SQL_users_Data_Full As Integer = 0
        Friend _SQL_users_Data_Clear As Integer = 0
        Friend _SQL_users_Data_Active As Integer = 0

        Friend _SQL_users_Data2_Full As Integer = 0
        Friend _SQL_users_Data2_Clear As Integer = 0
        Friend _SQL_users_Data2_Active As Integer = 0

        Friend SQL_trafofday_Data() As Decimal = Nothing


        Friend SQL_trafstat_Data As Object
        Friend ForcedRefillUsers As Date = Date.MinValue

        Friend ForcedRefillUsers2 As Date = Date.MinValue

        ''' <summary>
        ''' Stays -1 until MikroExport is first assigned; after that the setter keeps it equal to
        ''' the stored string's GetHashCode, so a stored export can be compared by hash without the
        ''' full text.
        ''' </summary>
        Friend MikroExportHash As Integer = -1
        Private _MikroExport As String = ""
        ''' <summary>
        ''' Assigning Nothing throws in the setter, because GetHashCode is called on the value
        ''' before it is stored; the hash field is then left unchanged.
        ''' </summary>
        Friend Property MikroExport As String
            Set(value As String)
                MikroExportHash = value.GetHashCode
                _MikroExport = value
            End Set
            Get
                Return _MikroExport
            End Get
        End Property

        ''' <summary>
        ''' Same pairing as MikroExportHash, kept in step by the MikroExport2 setter.
        ''' </summary>
        Friend MikroExportHash2 As Integer = -1
        Private _MikroExport2 As String = ""
        Friend Property MikroExport2 As String
            Set(value As String)
                MikroExportHash2 = value.GetHashCode
                _MikroExport2 = value
            End Set
            Get
                Return _MikroExport2
            End Get
        End Property

        ''' <summary>
        ''' Same pairing as MikroExportHash, kept in step by the MikroExport3 setter.
        ''' </summary>
        Friend MikroExportHash3 As Integer = -1
        Private _MikroExport3 As String = ""
        Friend Property MikroExport3 As String
            Set(value As String)
                MikroExportHash3 = value.GetHashCode
                _MikroExport3 = value
            End Set
            Get
                Return _MikroExport3
            End Get
        End Property

        Friend SingleMACimport As Boolean = False
        Friend UserColor As Color = Color.Black

        Friend _StatusGUID As Long = 0
        Friend Overloads Property StatusGUID() As Long
            Get
                Return _StatusGUID
            End Get
            Set(ByVal value As Long)
                ' The value 9999999999 is stored as 0; for example, after StatusGUID = 9999999999
                ' the getter returns 0, while any other value, including negatives, is stored
                ' unchanged.
                If value = 9999999999 Then
                    _StatusGUID = 0
                Else
                    _StatusGUID = value
                End If
            End Set
        End Property
        Friend HostName As String = ""
        Friend EmailServiceName As String = ""
        Private _DetailViewEnabled As Boolean = False
        Friend Property DetailViewEnabled() As Boolean
            Set(ByVal value As Boolean)
                _DetailViewEnabled = value
            End Set
            Get
                Return _DetailViewEnabled
            End Get
        End Property

        Friend Parent As User
        Friend BlockMoney As Single = 0
        ''' <summary>
        ''' Finds the entries in SpdLimIndexAndID that belong to MT_Obj's connection and, for each
        ''' one with a known queue ID, builds simple-queue command strings with
        ''' Core_Base.GetSimpleQueueStr and appends them to that router's DelayedActions3. Nothing
        ''' is queued when the router has no connection object. Errors are logged, not rethrown.
        ''' </summary>
        Private Sub CheckSpdLimID(ByVal MT_Obj As MikroTikObjects, ByRef DelayedCMD As System.Text.StringBuilder)
            Try
                Dim MyConnection As Settings.Connection = MT_Obj.MyConnection
                If IsNothing(MyConnection) = False Then
                    For ii = SpdLimIndexAndID.Count - 1 To 0 Step -1
                        ' TikName holds the connection GUID recorded by SetSPDLimID, so this
                        ' matches only this router's entry.
                        If SpdLimIndexAndID(ii).TikName = MyConnection.GUID Then
                            ' An empty ID means no queue is known on this router yet, so there is
                            ' nothing to rebuild.
                            If SpdLimIndexAndID(ii).ID.Length > 0 Then
                                Dim MyStrings As New List(Of String)
                                Core_Base.GetSimpleQueueStr(MyStrings, Parent, MT_Obj, SpdLimIndexAndID(ii).ID)
                                MT_Obj.DelayedActions3.Add(MyStrings)
                            End If
                        End If
                    Next

                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' A negative UserIndex returns at once; otherwise the index is not used further. For every
        ''' router object that has a connection the user's billing is linked to (LinkedToTik3),
        ''' CheckSpdLimID queues the user's simple-queue commands. Routers without a connection are
        ''' skipped.
        ''' </summary>
        Friend Sub RefreshAddressLists(ByVal UserIndex As Integer)

            Try
                If UserIndex < 0 Then Exit Sub
                Dim DelayedCMD As New System.Text.StringBuilder
                For ii = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim MT_Obj = MyParams.MTikObjects(ii)
                    Dim MyConnection As Settings.Connection = MT_Obj.MyConnection
                    If IsNothing(MyConnection) = False Then

                        If Parent.Billing.LinkedToTik3(MyConnection) Then
                            CheckSpdLimID(MT_Obj, DelayedCMD)

                        End If


                    End If
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try

        End Sub

        ''' <summary>
        ''' At most one entry per router GUID when filled through SetSPDLimID. Each entry holds the
        ''' router-side queue ID and an index for that router.
        ''' </summary>
        Friend SpdLimIndexAndID As New List(Of Core_Base.IDsAndTiks)
        ''' <summary>
        ''' Updates the entry for TikName in place, or appends one if none exists. For example,
        ''' SetSPDLimID("A", 5, 7) with no entry for 7 appends it; a later SetSPDLimID("B", 6, 7)
        ''' overwrites that same entry instead of adding a second.
        ''' </summary>
        Friend Sub SetSPDLimID(ByVal ID As String, ByVal Index As Long, ByVal TikName As Long)
            Try

                ' Null slots are skipped. The first match ends the method, so the append below
                ' only runs when no entry exists for this router.
                For ii As Int16 = SpdLimIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(SpdLimIndexAndID(ii)) = False Then
                        If SpdLimIndexAndID(ii).TikName = TikName Then
                            SpdLimIndexAndID(ii).ID = ID
                            SpdLimIndexAndID(ii).Index = Index
                            Exit Sub
                        End If
                    End If
                Next

                Dim tmpIDs As New Core_Base.IDsAndTiks(ID, TikName, Index)
                If IsNothing(tmpIDs) = False Then SpdLimIndexAndID.Add(tmpIDs)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, , True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the stored queue ID for the router, or "" when there is no entry or the lookup
        ''' fails.
        ''' </summary>
        Friend Function GetSPDLimID(ByVal TikName As Long) As String
            Try
                For ii As Int16 = SpdLimIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(SpdLimIndexAndID(ii)) = False Then
                        If SpdLimIndexAndID(ii).TikName = TikName Then Return SpdLimIndexAndID(ii).ID
                    End If
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, , True)
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Returns -1 when the router has no entry or the lookup fails; stored indexes are returned
        ''' as they are.
        ''' </summary>
        Friend Function GetSPDLimIndex(ByVal TikName As Long) As Long
            Try
                For ii As Int16 = SpdLimIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(SpdLimIndexAndID(ii)) = False Then
                        If SpdLimIndexAndID(ii).TikName = TikName Then Return SpdLimIndexAndID(ii).Index
                    End If
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            Return -1
        End Function


        ''' <summary>
        ''' One router-side hotspot user ID per router GUID, kept by the same update-or-append rule
        ''' as SpdLimIndexAndID, but without an index.
        ''' </summary>
        Friend HotSpotUserIndexAndID As New List(Of Core_Base.IDsAndTiks4)
        Friend Sub SetHotSpotUserID(ByVal ID As String, ByVal TikName As Long)
            Try

                For ii As Int16 = HotSpotUserIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(HotSpotUserIndexAndID(ii)) = False Then
                        If HotSpotUserIndexAndID(ii).TikName = TikName Then
                            HotSpotUserIndexAndID(ii).ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim tmpIDs As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(tmpIDs) = False Then HotSpotUserIndexAndID.Add(tmpIDs)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Returns "" when no ID is recorded for the router.
        ''' </summary>
        Friend Function GetHotSpotUserID(ByVal TikName As Long) As String
            Try
                For ii As Int16 = HotSpotUserIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(HotSpotUserIndexAndID(ii)) = False Then
                        If HotSpotUserIndexAndID(ii).TikName = TikName Then Return HotSpotUserIndexAndID(ii).ID
                    End If
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' IDs of the user's active hotspot session, one per router GUID, kept by the same
        ''' update-or-append rule.
        ''' </summary>
        Friend HotSpotActiveUserIndexAndID As New List(Of Core_Base.IDsAndTiks4)
        Friend Sub SetHotSpotActiveUserID(ByVal ID As String, ByVal TikName As Long)
            Try
                For ii As Int16 = HotSpotActiveUserIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(HotSpotActiveUserIndexAndID(ii)) = False Then
                        If HotSpotActiveUserIndexAndID(ii).TikName = TikName Then
                            HotSpotActiveUserIndexAndID(ii).ID = ID
                            Exit Sub
                        End If
                    End If
                Next

                Dim tmpIDs As New Core_Base.IDsAndTiks4(ID, TikName)
                If IsNothing(tmpIDs) = False Then HotSpotActiveUserIndexAndID.Add(tmpIDs)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub
        ''' <summary>
        ''' Returns "" when no active session ID is recorded for the router.
        ''' </summary>
        Friend Function GetHotSpotActiveUserID(ByVal TikName As Long) As String
            Try
                For ii As Int16 = HotSpotActiveUserIndexAndID.Count - 1 To 0 Step -1
                    If IsNothing(HotSpotActiveUserIndexAndID(ii)) = False Then
                        If HotSpotActiveUserIndexAndID(ii).TikName = TikName Then Return HotSpotActiveUserIndexAndID(ii).ID
                    End If
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
            Return ""
        End Function


        ''' <summary>
        ''' GUIDs of the routers where the user was seen active, with no duplicates. Every change
        ''' takes a SyncLock on the list itself.
        ''' </summary>
        Friend _LastActivityTiksGUID As New List(Of Long)
        Friend ReadOnly Property LastActivityTiksGUID As ReadOnlyCollection(Of Long)
            Get
                SyncLock _LastActivityTiksGUID
                    ' AsReadOnly returns a view over the live list, not a copy, so the lock covers
                    ' only the wrapper's creation, not later reads through it.
                    Return _LastActivityTiksGUID.AsReadOnly
                End SyncLock
            End Get
        End Property
        ''' <summary>
        ''' Adds a router GUID only if it is absent. ProcessActivityInAllTiks runs only for a new
        ''' addition, so a router already in the list triggers no extra address-list checks.
        ''' </summary>
        Friend Sub AddLastActivityTik(ByVal ID As Long)
            Try
                Dim ProcessActivity = False
                SyncLock _LastActivityTiksGUID
                    If _LastActivityTiksGUID.IndexOf(ID) < 0 Then
                        _LastActivityTiksGUID.Add(ID)
                        ProcessActivity = True
                    End If
                End SyncLock
                ' Runs after the lock is released, so the address-list checks do not hold the list
                ' lock.
                If ProcessActivity Then ProcessActivityInAllTiks()
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub
        ''' <summary>
        ''' A non-negative ID removes that router GUID. Any negative ID, such as -1, clears the
        ''' whole list.
        ''' </summary>
        Friend Sub RemoveLastActivityTik(ByVal ID As Long)
            Try
                SyncLock _LastActivityTiksGUID
                    If ID > -1 Then
                        _LastActivityTiksGUID.Remove(ID)
                    Else
                        If _LastActivityTiksGUID.Count > 0 Then _LastActivityTiksGUID.Clear()
                    End If
                End SyncLock
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Acts only when settings are initialized, more than one connection is configured,
        ''' ActivateInAllTiks is off, and the user is linked to more than one router. Then each
        ''' IP/MAC entry re-checks its on, white and off user address lists and its on and off
        ''' tariff lists on every router that is in the activity list and is linked by LinkedToTik3
        ''' or LinkedToTik4.
        ''' </summary>
        Private Sub ProcessActivityInAllTiks()
            If MyParams.Initialized Then
                If MyParams.ConnectParams.Count > 1 Then
                    If MyParams.ActivateInAllTiks = False Then
                        Try
                            Dim NTiksLinked As Integer = Parent.Billing.NTiksLinked
                            If NTiksLinked > 1 Then
                                For i1 = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim LclIP_MAC = Parent.Autorize.IP_MAC(i1)

                                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                        Dim LclMTikObj As MikroTikObjects = MyParams.MTikObjects(i)
                                        Dim LclConnection As Connection = LclMTikObj.MyConnection
                                        If IsNothing(LclConnection) Then Continue For
                                        ' Routers where no activity was recorded are left
                                        ' untouched.
                                        If _LastActivityTiksGUID.IndexOf(LclConnection.GUID) > -1 Then

                                            If Parent.Billing.LinkedToTik3(LclConnection) Or Parent.Billing.LinkedToTik4(LclConnection) Then
                                                LclIP_MAC.CheckOnUsersAdrListID(LclMTikObj)
                                                LclIP_MAC.CheckWhiteUsersAdrListID(LclMTikObj)
                                                LclIP_MAC.CheckOffUsersAdrListID(LclMTikObj)
                                                LclIP_MAC.CheckOnTariffAdrListID(LclMTikObj)
                                                LclIP_MAC.CheckOffTariffAdrListID(LclMTikObj)
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        Catch exx As Exception
                            Core_Base.ErrorToLog(exx)
                        End Try
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Queues a GetUserMAC action for each IP/MAC entry that has no MAC, a correct IP and no
        ''' first MAC obtained yet. Unless Forced, it does nothing while the group's
        ''' GetUsersFirstMAC is off. With MT_Obj given, only that router is asked. Otherwise every
        ''' router linked by LinkedToTik3 gets its own action, so one entry on three linked routers
        ''' is queued three times.
        ''' </summary>
        Friend Sub CheckReadMAC(Optional MT_Obj As MikroTikObjects = Nothing, Optional Forced As Boolean = False)
            Try
                If Forced = False Then
                    If Parent.Billing.Group.GetUsersFirstMAC = False Then Exit Sub
                End If

                If IsNothing(MT_Obj) = False Then
                    For ia = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim LclIP_MAC = Parent.Autorize.IP_MAC(ia)
                        'проверяем, если нет MAC-я брать его на найденном микротике
                        If LclIP_MAC.MAC.Length = 0 And LclIP_MAC.IsCorrectIP = True And LclIP_MAC.FirstMACwasObtained = False Then
                            Dim tmpAction As New Core_Base.DelayedAction2(Nothing, LclIP_MAC, Core_Base.DelayedAction2.DelayedActionID.GetUserMAC)
                            Core_Base.AddToActionStack(tmpAction, MT_Obj)
                        End If
                    Next
                Else
                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        ' The optional parameter is reused as the loop variable once no router was
                        ' passed.
                        MT_Obj = MyParams.MTikObjects(i)
                        Dim MyConnection As Settings.Connection = MT_Obj.MyConnection
                        If IsNothing(MyConnection) = False Then
                            If Parent.Billing.LinkedToTik3(MyConnection) Then
                                For ia = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim LclIP_MAC = Parent.Autorize.IP_MAC(ia)
                                    'проверяем, если нет MAC-я брать его на найденном микротике
                                    If LclIP_MAC.MAC.Length = 0 And LclIP_MAC.IsCorrectIP = True And LclIP_MAC.FirstMACwasObtained = False Then
                                        Dim tmpAction As New Core_Base.DelayedAction2(Nothing, LclIP_MAC, Core_Base.DelayedAction2.DelayedActionID.GetUserMAC)
                                        Core_Base.AddToActionStack(tmpAction, MT_Obj)
                                    End If
                                Next
                            End If
                        End If

                    Next
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, , True)
            End Try
        End Sub

        ''' <summary>
        ''' The getter sums CurRx over all IP/MAC entries, while the setter writes only the first
        ''' entry. With entries at 100 and 50 the getter returns 150; setting 300 makes the first
        ''' entry 300, so the getter then returns 350. An empty IP_MAC makes the setter's Item(0)
        ''' throw, and the error is logged.
        ''' </summary>
        Friend Property CurRx As Long
            Get
                Dim tmp As Long = 0
                Try
                    ' Parent is not checked here: a missing Parent raises an exception that is
                    ' logged, and 0 is returned.
                    For Each ipmac In Parent.Autorize.IP_MAC
                        tmp += ipmac.CurRx
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                Return tmp
            End Get
            Set(value As Long)
                Try
                    If IsNothing(Parent) = False Then Parent.Autorize.IP_MAC.Item(0).CurRx = value
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The getter sums CurTx over all IP/MAC entries, while the setter writes only the first
        ''' entry, the same as CurRx.
        ''' </summary>
        Friend Property CurTx As Long
            Get
                Dim tmp As Long = 0
                Try
                    For Each ipmac In Parent.Autorize.IP_MAC
                        tmp += ipmac.CurTx
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                Return tmp
            End Get
            Set(value As Long)
                Try
                    If IsNothing(Parent) = False Then Parent.Autorize.IP_MAC.Item(0).CurTx = value
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
            End Set
        End Property

        Friend LastActiveTraffic As Decimal = 0

        ''' <summary>
        ''' Returns the latest LastActiveTime among the IP/MAC entries. Starting from New Date,
        ''' which is Date.MinValue, it returns MinValue when there is no Parent or no entries. Only
        ''' strictly later times replace the current maximum.
        ''' </summary>
        Friend ReadOnly Property LastActiveTime As Date
            Get
                Dim tmp As Date = New Date
                Try
                    If IsNothing(Parent) = False Then
                        For i = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1

                            If (Parent.Autorize.IP_MAC(i).LastActiveTime - tmp).TotalSeconds > 0 Then tmp = Parent.Autorize.IP_MAC(i).LastActiveTime

                        Next
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try
                Return tmp

            End Get
        End Property

        Friend ConnectedAgent_ As Boolean
        ''' <summary>
        ''' The setter queues router work only when the value actually changes and the group's
        ''' BlockWithoutAgent is on.
        ''' </summary>
        Friend Property ConnectedAgent As Boolean
            Get
                Return ConnectedAgent_
            End Get
            Set(value As Boolean)
                Try
                    If ConnectedAgent_ <> value Then
                        If Parent.Billing.Group.BlockWithoutAgent Then


                            Dim myMTObjects As New List(Of MikroTikObjects)
                            ' Iterates a local copy of the router objects, so later changes to
                            ' MyParams.MTikObjects do not affect this pass.
                            myMTObjects.AddRange(MyParams.MTikObjects)

                            For iA = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim MyIPMAC = Parent.Autorize.IP_MAC.Item(iA)

                                For It = myMTObjects.Count - 1 To 0 Step -1
                                    Dim MT_Obj = myMTObjects(It)
                                    Dim MyConnection As Settings.Connection = MT_Obj.MyConnection
                                    If IsNothing(MyConnection) = False Then
                                        ' Only enabled, logged-in routers that are linked to the
                                        ' user and have finished their first state sync get
                                        ' actions.
                                        If MyConnection.Enabled = True And MT_Obj.MTik.LogedIn = True And Parent.Billing.LinkedToTik3(MyConnection) And MyConnection.FirstSyncStatesEnded Then
                                            ' The tariff-off action is queued before the tariff-on
                                            ' action for each IP/MAC entry on each qualifying
                                            ' router.
                                            Dim tmpAction As New Core_Base.DelayedAction2(Nothing, MyIPMAC, Core_Base.DelayedAction2.DelayedActionID.TariffOffAdrListID)
                                            Core_Base.AddToActionStack(tmpAction, MT_Obj)

                                            tmpAction = New Core_Base.DelayedAction2(Nothing, MyIPMAC, Core_Base.DelayedAction2.DelayedActionID.TariffOnAdrListID)
                                            Core_Base.AddToActionStack(tmpAction, MT_Obj)
                                        End If
                                    End If
                                Next
                            Next


                        End If
                    End If

                    ' Stored only after queuing, so an exception above leaves the old value in
                    ' place, and a later assignment of the same value still counts as a change.
                    ConnectedAgent_ = value

                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, , True, False)
                End Try
            End Set
        End Property
        Friend MyGUID As String = ""

        Private _DaysToStop2 As Date = Date.MinValue
        Friend Property DaysToStop2() As Date
            Set(ByVal value As Date)
                _DaysToStop2 = value
            End Set
            Get
                Return _DaysToStop2
            End Get
        End Property
        Private _DaysToStop3 As Integer = 0
        Friend Property DaysToStop3() As Integer
            Set(ByVal value As Integer)
                If _DaysToStop3 <> value Then
                    _DaysToStop3 = value
                End If
            End Set
            Get
                Return _DaysToStop3
            End Get
        End Property
        Friend DaysToPay As Integer = 0
        Friend CurPaySize As Single = 0
        Friend CurPaySizeServices As Single = 0

        Friend LastResetTraffic As Boolean = False
        Friend PrevSimpleQueueTrafficRx As Decimal
        Friend PrevSimpleQueueTrafficTx As Decimal

        Friend TrafToDynamicPorts As Long
        Friend TrafToDynamicPortsStart As Date = Date.MinValue

        Friend LastFlowMinuteStart As Date = Now
        Friend SavedFlowStrings As Integer
        Friend WebAutorized As Boolean
        Friend TIClientGUID As String = ""
        Public Sub New(CurRx_ As Long, CurTx_ As Long, Parent_ As User)
            CurRx = CurRx_
            CurTx = CurTx_
            Parent = Parent_
        End Sub
        Friend MSGtoSend As New List(Of String)
        ''' <summary>
        ''' MemberwiseClone is shallow: the clone shares Parent and the same lists
        ''' (SpdLimIndexAndID, the hotspot lists, _LastActivityTiksGUID, MSGtoSend), so changes made
        ''' through either object are seen by both.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        Friend TmpValue As Object

    End Class

    ''' <summary>
    ''' Holds a user's monthly traffic thresholds and step settings, and reads current monthly
    ''' traffic from Parent's IP/MAC entries.
    ''' </summary>
    Friend Class MonthLimits
        Implements ICloneable
        Friend PrevOut As Integer
        Friend MaxMonthTraffic As Decimal
        Friend StepRx As Long
        Friend StepTx As Long
        Friend StepPriority As Single = 0
        Friend MinStepedRx As Long
        Friend MinStepedTx As Long
        Friend MinStepedPriority As Single = 8
        Friend ResetTrafficOn1stDayInMonth As Boolean = False
        Friend BlockOnZero As Boolean = False
        Friend Parent As User
        Friend MinimumLimitRx As Boolean
        Friend MinimumLimitTx As Boolean

        Friend TrafLimActive As Boolean
        Friend BonusMonthTrafRx As Long
        Friend BonusMonthTrafTx As Long

        ''' <summary>
        ''' Sums CurMonthTraffic over all IP/MAC entries. For example, entries at 1.5 and 2 give
        ''' 3.5. It returns 0 when Parent is Nothing or when a logged exception occurs.
        ''' </summary>
        Friend ReadOnly Property CurMonthTraffic As Decimal
            Get
                Dim tmp As New Decimal()
                Try
                    If IsNothing(Parent) = False Then
                        For Each ipmac In Parent.Autorize.IP_MAC
                            tmp += ipmac.CurMonthTraffic
                        Next
                    End If

                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                Return tmp
            End Get
        End Property
        ''' <summary>
        ''' Sums the outgoing monthly traffic the same way, returning 0 when there is no Parent.
        ''' </summary>
        Friend ReadOnly Property CurMonthTrafficOut As Decimal
            Get
                Dim tmp As New Decimal()
                Try
                    If IsNothing(Parent) = False Then
                        For Each ipmac In Parent.Autorize.IP_MAC
                            tmp += ipmac.CurMonthTrafficOut
                        Next
                    End If

                Catch ex As Exception
                    Core_Base.ErrorToLog(ex)
                End Try

                Return tmp
            End Get
        End Property

        Private _CurMonthStart As Date = Date.MinValue
        Friend Property CurMonthStart() As Date
            Set(ByVal value As Date)
                _CurMonthStart = value
            End Set
            Get
                Return _CurMonthStart
            End Get
        End Property

        ''' <summary>
        ''' Copies the given limits and Parent. PrevOut, ResetTrafficOn1stDayInMonth,
        ''' MinimumLimitRx/Tx, TrafLimActive and CurMonthStart keep their defaults.
        ''' </summary>
        Public Sub New(ByVal MaxMonthTraffic_ As Decimal, ByVal Parent_ As User, StepRx_ As Long, StepTx_ As Long, StepPriority_ As Single, MinStepedRx_ As Long, MinStepedTx_ As Long, MinStepedPriority_ As Single, BlockOnZero_ As Boolean, BonusMonthTrafRx_ As Long, BonusMonthTrafTx_ As Long)
            MaxMonthTraffic = MaxMonthTraffic_
            StepRx = StepRx_
            StepTx = StepTx_
            StepPriority = StepPriority_
            MinStepedRx = MinStepedRx_
            MinStepedTx = MinStepedTx_
            MinStepedPriority = MinStepedPriority_
            BlockOnZero = BlockOnZero_
            Parent = Parent_
            BonusMonthTrafRx = BonusMonthTrafRx_
            BonusMonthTrafTx = BonusMonthTrafTx_
        End Sub

        ''' <summary>
        ''' Shallow copy: the clone points to the same Parent.
        ''' </summary>
        Friend Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

End Class
End Namespace
