' Keeps a router's web proxy and its captive-page proxy access rule in line with the billing
' settings, and reloads or clears the router's static BadHosts address list. CheckProxy reads the
' current proxy and access-rule state over the RouterOS API, queues any corrective commands and
' sends them together through ProcessDelayed at the end. BadHostClass carries the parent
' SyncStates, the connection settings and the object store, opens its own router connection, and
' hands what it reads to the parent's EDIT_LAN_LIST. A shared GUID list in Core_Base, checked
' under a lock, stops the same connection from running the BadHosts load twice at once. The other
' small classes and enums only hold rule fields and sync choices.
Imports System.Text
Imports MikroBillPlugs

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' Reads /ip/proxy and /ip/proxy/access and queues set or add commands so the proxy listens on
    ''' WEB_CapPort and one access rule with comment MikroBILL_WEB_CAP denies port 80. When the
    ''' connection is flagged for cleaning, it queues commands that disable the proxy and that rule
    ''' instead.
    ''' </summary>
    Public Sub CheckProxy(ByVal MyTik As MikroTik, ByVal MyConnection As Settings.Connection)
        ' Each entry is one finished API sentence. Nothing is sent until ProcessDelayed runs, so
        ' an exception after some commands were queued still lets those commands go out at the
        ' end.
        Dim Delayed As New List(Of StringBuilder)
        Try
            ' Read once into a local, so clearing the connection flag further down does not change
            ' which path the rest of this call takes.
            Dim NeedClean As Boolean = MyConnection.NeedToCleanWebProxy
            ' The proxy itself is only read when captive-page mode is on or a clean-up is pending.
            ' The access-rule check below runs in every case.
            If Core_Base.MyParams.WebCapNew Or NeedClean Then
                ' Send and read run with API logging switched off, and the send is made under
                ' NetworkLock so other threads cannot write to the same socket at the same time.
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/ip/proxy/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False
                Dim ProxyLines As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                ' Leaves before ProcessDelayed, so anything already queued is dropped when the
                ' link is gone.
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
                Dim ProxyInfo As MTRI = Nothing
                If ProxyLines.Count > 0 Then
                    ' Only the first reply line is parsed, because /ip/proxy holds a single
                    ' settings record. If there are no lines, nothing is checked.
                    ProxyInfo = MTstackF.FindParams(ProxyLines(0), Nothing)
                    If Not NeedClean Then
                        ' Any mismatch queues one set command with all four values. For example,
                        ' port "8080" with WEB_CapPort 8081 queues =port=8081. A non-numeric port
                        ' makes CInt throw, and that lands in the Catch.
                        If ProxyInfo.Disabled Or Not (CInt(ProxyInfo.Port) = Core_Base.MyParams.WEB_CapPort) Or ProxyInfo.src_address <> "0.0.0.0" Or ProxyInfo.Parent_proxy <> "0.0.0.0" Then
                            Dim SetProxy As New StringBuilder
                            SetProxy.Append(ReturnWithLen("/ip/proxy/set"))
                            SetProxy.Append(ReturnWithLen("=enabled=yes"))
                            SetProxy.Append(ReturnWithLen("=parent-proxy=0.0.0.0"))
                            SetProxy.Append(ReturnWithLen("=src-address=0.0.0.0"))
                            ' The trailing null character closes the API sentence after the last
                            ' word.
                            SetProxy.Append(ReturnWithLen("=port=" & CStr(Core_Base.MyParams.WEB_CapPort)) & vbNullChar)
                            Delayed.Add(SetProxy)
                        End If
                    Else
                        ' The flag is cleared as soon as the proxy has been read, even when the
                        ' proxy is already disabled and nothing gets queued.
                        MyConnection.NeedToCleanWebProxy = False
                        If Not IsNothing(ProxyInfo) Then
                            If Not ProxyInfo.Disabled Then
                                Dim DisableProxy As New StringBuilder
                                DisableProxy.Append(ReturnWithLen("/ip/proxy/set"))
                                DisableProxy.Append(ReturnWithLen("=enabled=no") & vbNullChar)
                                Delayed.Add(DisableProxy)
                            End If
                        End If
                    End If
                End If
            End If

            ' The rules are read again on every call, whatever the state of NeedClean and
            ' WebCapNew.
            MyTik.TemporaryNoWriteAPIlogs = True
            SyncLock MyTik.NetworkLock
                MyTik.Send("/ip/proxy/access/print", True)
            End SyncLock
            MyTik.TemporaryNoWriteAPIlogs = False
            Dim AccessLines As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
            If Not MyTik.Connected Then
                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            Dim AccessRules As List(Of MTRI) = MTstackF.GetMTRI(AccessLines, Back_MT_Controller.Parent)
            For Each Rule As MTRI In AccessRules
                ' Only the first rule with this exact comment is handled. Reaching it leaves the
                ' loop through Exit Sub or Exit Try.
                If Rule.Comment = "MikroBILL_WEB_CAP" Then
                    ' In clean-up mode the rule is disabled rather than removed. The queue is
                    ' flushed here because Exit Sub skips the ProcessDelayed call at the end.
                    If NeedClean Then
                        MyConnection.NeedToCleanWebProxy = False
                        If Not Rule.Disabled Then
                            Dim DisableRule As New StringBuilder
                            DisableRule.Append(ReturnWithLen("/ip/proxy/access/set"))
                            DisableRule.Append(ReturnWithLen("=.id=" & Rule.ID))
                            DisableRule.Append(ReturnWithLen("=disabled=yes") & vbNullChar)
                            Delayed.Add(DisableRule)
                        End If
                        ProcessDelayed(Delayed)
                        Exit Sub
                    End If
                    If Rule.Disabled Or (Rule.action <> "true" And Rule.action <> "deny") Or Not (CInt(Rule.dst_port) = 80) Or (Rule.Redirect_to <> Core_Base.MyParams.WEB_CapIP & ":" & CStr(Core_Base.MyParams.WEB_CapPort) & "/" And MyTik.Ver.Ver_INT < 700) Then
                        Dim SetRule As New StringBuilder
                        SetRule.Append(ReturnWithLen("/ip/proxy/access/set"))
                        SetRule.Append(ReturnWithLen("=.id=" & Rule.ID))
                        SetRule.Append(ReturnWithLen("=disabled=no"))
                        SetRule.Append(ReturnWithLen("=action=deny"))
                        ' redirect-to is only written for routers whose Ver_INT is below 700,
                        ' matching the comparison above.
                        If MyTik.Ver.Ver_INT < 700 Then SetRule.Append(ReturnWithLen("=redirect-to=" & Core_Base.MyParams.WEB_CapIP & ":" & CStr(Core_Base.MyParams.WEB_CapPort) & "/"))
                        SetRule.Append(ReturnWithLen("=dst-port=80") & vbNullChar)
                        Delayed.Add(SetRule)
                    End If
                    ' Jumps to the ProcessDelayed call after End Try, so the add branch below runs
                    ' only when no rule with the marker comment exists.
                    Exit Try
                End If
            Next
            ' A new rule is only created when both the no-money-to-web option and captive-page
            ' mode are on. It carries the marker comment so later calls find and correct it.
            If Core_Base.MyParams.NoMoneyToWEB And Core_Base.MyParams.WebCapNew Then
                Dim AddRule As New StringBuilder
                AddRule.Append(ReturnWithLen("/ip/proxy/access/add"))
                AddRule.Append(ReturnWithLen("=disabled=no"))
                AddRule.Append(ReturnWithLen("=action=deny"))
                AddRule.Append(ReturnWithLen("=dst-port=80"))
                If MyTik.Ver.Ver_INT < 700 Then AddRule.Append(ReturnWithLen("=redirect-to=" & Core_Base.MyParams.WEB_CapIP & ":" & CStr(Core_Base.MyParams.WEB_CapPort) & "/"))
                AddRule.Append(ReturnWithLen("=comment=MikroBILL_WEB_CAP") & vbNullChar)
                Delayed.Add(AddRule)
            End If
        Catch ex As Exception
            ' Exceptions are logged and then swallowed, and the queued commands are still
            ' processed below.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ProcessDelayed(Delayed)
    End Sub

    ''' <summary>
    ''' Returns False only when the connection limits simple queues to connected users, the user is
    ''' connected with DialIn set, and the user's ShortGUID is missing from ConnectedGUIDS. Every
    ''' other case returns True, and so does an exception.
    ''' </summary>
    Public Function CheckNeedCreateSimpleQueue(ByVal Usr As User, ByVal MyConnection As Settings.Connection) As Object
        Try
            If MyConnection.SimpleQueuesWithOnlyConnectedUsers Then
                If Usr.Billing.Connected And Usr.Autorize.DialIn Then
                    ' IndexOf returning a negative value means the GUID is not in the list.
                    If MyConnection.ConnectedGUIDS.IndexOf(Usr.Autorize.ShortGUID) < 0 Then
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return True
    End Function

    Friend Enum SyncActions
        OnlyQueueTree
        OnlyFirewallFilters
        OnlyNAT
        OnlyAdrList
        OnlyPools
        OnlyLansLists
    End Enum
    Friend Enum TrafficDirection
        Up
        Down
    End Enum
    Friend Enum GetMangleForBallanceInfo
        MarkConnection
        MarkPacket
    End Enum
    ''' <summary>
    ''' Field holder for one mangle rule. Each field defaults to an empty string, except
    ''' Passthrough, which defaults to True, so callers pass only the parts they need.
    ''' </summary>
    Friend Class MangleInfo
        Friend Chain As String = ""
        Friend SrcAddress As String = ""
        Friend DstAddress As String = ""
        Friend SrcAddressList As String = ""
        Friend DstAddressList As String = ""
        Friend PacketMark As String = ""
        Friend Action As String = ""
        Friend ActionValue As String = ""
        Friend Passthrough As Boolean = True
        Friend Comment As String = ""
        Friend ConnectionState As String = ""
        Friend InInterface As String = ""
        Friend ConnectionMark As String = ""
        Public Sub New(
                      Optional ByVal Chain_ As String = "",
                      Optional ByVal SrcAddress_ As String = "",
                      Optional ByVal DstAddress_ As String = "",
                      Optional ByVal SrcAddressList_ As String = "",
                      Optional ByVal DstAddressList_ As String = "",
                      Optional ByVal PacketMark_ As String = "",
                      Optional ByVal Action_ As String = "",
                      Optional ByVal ActionValue_ As String = "",
                      Optional ByVal Passthrough_ As Boolean = True,
                      Optional ByVal Comment_ As String = "",
                      Optional ByVal ConnectionState_ As String = "",
                      Optional ByVal InInterface_ As String = "",
                      Optional ByVal ConnectionMark_ As String = ""
                      )
            Chain = Chain_
            SrcAddress = SrcAddress_
            DstAddress = DstAddress_
            SrcAddressList = SrcAddressList_
            DstAddressList = DstAddressList_
            PacketMark = PacketMark_
            Action = Action_
            ActionValue = ActionValue_
            Passthrough = Passthrough_
            Comment = Comment_
            ConnectionState = ConnectionState_
            InInterface = InInterface_
            ConnectionMark = ConnectionMark_
        End Sub
    End Class
    Friend Enum RuleTypeInfo
        Main
        Turbo
        Credit
        Blocked
    End Enum
    Friend Class LAN_LIST_INFO_CLASS
        Friend LI As String = ""
        Friend LI_Hash_Int As ULong
        Friend IsHostA As Boolean
    End Class
    ''' <summary>
    ''' Runs the BadHosts address-list sync for one connection, using its own router session rather
    ''' than the one the caller holds.
    ''' </summary>
    Friend Class BadHostClass
        Friend Parent As SyncStates
        Friend MyConnection As Settings.Connection
        Friend ParentMTikObject As MikroTikObjects
        ''' <summary>
        ''' If the BadHosts lan list is linked to this connection, it fetches the router's static
        ''' BadHosts entries and passes them to EDIT_LAN_LIST. Otherwise it removes all of those
        ''' entries from the router and calls EDIT_LAN_LIST with an empty list.
        ''' </summary>
        Public Sub BadHost_EDIT_LAN_LIST()
            Try
                ' The whole router exchange runs while this shared lock is held. Calls for other
                ' connections wait on the lock until this one finishes.
                SyncLock Core_Base.BadHostsNowLoadToTiks
                    ' When this GUID is already in the list, the call does nothing at all.
                    If Core_Base.BadHostsNowLoadToTiks.IndexOf(MyConnection.GUID) < 0 Then
                        Core_Base.BadHostsNowLoadToTiks.Add(MyConnection.GUID)
                        Dim MyLanList As Settings.LanListInfo = FindIndexCore.FindLanIndex2("BadHosts")
                        If Not IsNothing(MyLanList) Then
                            ' The list counts as linked when LinkedToTik holds this connection's
                            ' GUID or the literal value 12211221122112.
                            If MyLanList.LinkedToTik.IndexOf(MyConnection.GUID) > -1 Or MyLanList.LinkedToTik.IndexOf(12211221122112) > -1 Then
                                ' A fresh MikroTik object is used and closed in Finally, so a
                                ' failed login or an early exit does not leave a socket open.
                                Dim Tik2 As New MikroTik(MyConnection.GUID)
                                Tik2.ParentGUID = MyConnection.GUID
                                Try
                                If Not IsNothing(Tik2.ConnectToMikroTik(False)) Then
                                    If Tik2.Login(MyConnection.Login, MyConnection.Pass, False, False) Then
                                        Dim T1 As Date = Now
                                        Tik2.TemporaryNoWriteAPIlogs = True
                                        SyncLock Tik2.NetworkLock
                                            ' Asks for only the listed properties of static
                                            ' entries whose list is BadHosts. The closing "?#&"
                                            ' query word combines the two preceding conditions
                                            ' with AND.
                                            Tik2.Send("/ip/firewall/address-list/print", False)
                                            Tik2.Send("=.proplist=.id,address,list,disabled,comment", False)
                                            Tik2.Send("?=dynamic=false", False)
                                            Tik2.Send("?=list=BadHosts", False)
                                            Tik2.Send("?#&", True)
                                        End SyncLock
                                        Tik2.TemporaryNoWriteAPIlogs = False
                                        Dim ArpListFromTik As New List(Of MTRI)
                                        Dim BadHostsLines As List(Of String) = Tik2.ReadToEnd(False, 0L, False, False)
                                        ' Exit Sub still runs both Finally blocks, so the
                                        ' connection is closed and the GUID is taken out of the
                                        ' shared list.
                                        If Not Tik2.Connected Then
                                            WriteToLog("[dbg] Connection lost to '" & Tik2.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If
                                        For Each BadHostsLine As String In BadHostsLines
                                            Dim bh As MTRI = MTstackF.FindParams_AddressList(BadHostsLine)
                                            ArpListFromTik.Add(bh)
                                        Next
                                        Dim DSEC As Single = (Now - T1).TotalSeconds
                                        If Tik2.Connected Then
                                            ' The connection is closed before EDIT_LAN_LIST runs,
                                            ' and that call is made only if the link was still up
                                            ' after the read.
                                            Tik2.Close()
                                            Me.Parent.EDIT_LAN_LIST(New String() {"BadHosts", "BadHosts", MyLanList.LanText, MyLanList.GUID}, ArpListFromTik, Me.MyConnection, Me.ParentMTikObject)
                                            Core_Base.BadHostsNowLoadToTiks.Remove(MyConnection.GUID)
                                        End If
                                        Dim TS As String = ""
                                    End If
                                End If
                                Finally
                                    If Tik2.Connected Then Tik2.Close()
                                End Try
                            Else
                                ' The list is not linked to this router, so every static BadHosts
                                ' entry on it is deleted.
                                Dim Tik3 As New MikroTik(MyConnection.GUID)
                                Tik3.ParentGUID = MyConnection.GUID
                                Try
                                If Not IsNothing(Tik3.ConnectToMikroTik(False)) Then
                                    If Tik3.Login(MyConnection.Login, MyConnection.Pass, False, False) Then
                                        Dim T1 As Date = Now
                                        Tik3.TemporaryNoWriteAPIlogs = True
                                        SyncLock Tik3.NetworkLock
                                            Tik3.Send("/ip/firewall/address-list/print", False)
                                            ' Only .id is requested, because the IDs are all the
                                            ' remove command needs.
                                            Tik3.Send("=.proplist=.id", False)
                                            Tik3.Send("?=dynamic=false", False)
                                            Tik3.Send("?=list=BadHosts", False)
                                            Tik3.Send("?#&", True)
                                        End SyncLock
                                        Tik3.TemporaryNoWriteAPIlogs = False
                                        Dim Remove As New StringBuilder
                                        Dim removeList As New List(Of MTRI)
                                        Dim BadHostsLines As List(Of String) = Tik3.ReadToEnd(False, 0L, False, False)
                                        If Not Tik3.Connected Then
                                            WriteToLog("[dbg] Connection lost to '" & Tik3.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                            Exit Sub
                                        End If

                                        For Each BadHostsLine As String In BadHostsLines
                                            Dim ar As MTRI = MTstackF.FindParams(BadHostsLine, Nothing)

                                            ' IDs are joined with commas and sent in batches. When
                                            ' the buffer reaches 1024 characters, the batch is
                                            ' sent and the current ID starts a new one. With
                                            ' four-character IDs such as "*1A," the 257th ID
                                            ' triggers the send of the first 256.
                                            If Remove.Length < 1024 Then
                                                Remove.Append(ar.ID & ",")
                                            Else
                                                Dim RemoveLines As List(Of String)
                                                SyncLock Tik3.NetworkLock
                                                    Tik3.Send("/ip/firewall/address-list/remove", False)
                                                    Tik3.Send("=numbers=" & Remove.ToString.TrimEnd(","c), True)
                                                End SyncLock
                                                RemoveLines = Tik3.ReadToEnd(False, 0L, False, False)
                                                If Not Tik3.Connected Then
                                                    WriteToLog("[dbg] Connection lost to '" & Tik3.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                    Exit Sub
                                                End If
                                                Remove.Clear()
                                                Remove.Append(ar.ID & ",")
                                            End If
                                        Next
                                        ' Sends whatever is left after the loop. When the router
                                        ' returned no entries, the buffer is empty and no remove
                                        ' is sent.
                                        If Remove.Length > 0 Then
                                            Dim RemoveLines As List(Of String)
                                            SyncLock Tik3.NetworkLock
                                                Tik3.Send("/ip/firewall/address-list/remove", False)
                                                Tik3.Send("=numbers=" & Remove.ToString.TrimEnd(","c), True)
                                            End SyncLock
                                            RemoveLines = Tik3.ReadToEnd(False, 0L, False, False)
                                            If Not Tik3.Connected Then
                                                WriteToLog("[dbg] Connection lost to '" & Tik3.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                                Exit Sub
                                            End If
                                            Remove.Clear()
                                        End If

                                        Dim DSEC As Single = (Now - T1).TotalSeconds
                                        If Tik3.Connected Then
                                            Tik3.Close()
                                            ' removeList is never filled, so EDIT_LAN_LIST
                                            ' receives an empty router-side list.
                                            Me.Parent.EDIT_LAN_LIST(New String() {"BadHosts", "BadHosts", MyLanList.LanText, MyLanList.GUID}, removeList, Me.MyConnection, Me.ParentMTikObject)
                                            Core_Base.BadHostsNowLoadToTiks.Remove(MyConnection.GUID)
                                        End If
                                        Dim TS As String = ""
                                    End If
                                End If
                                Finally
                                    If Tik3.Connected Then Tik3.Close()
                                End Try
                            End If
                        End If
                    End If
                End SyncLock
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            Finally
                ' Always takes the GUID out of the shared list so later calls for this connection
                ' can run again. Errors during that clean-up are ignored.
                Try
                    SyncLock Core_Base.BadHostsNowLoadToTiks
                        Core_Base.BadHostsNowLoadToTiks.Remove(MyConnection.GUID)
                    End SyncLock
                Catch ex2 As Exception
                End Try
            End Try
        End Sub
        Public Sub New(ByVal Parent_ As SyncStates, ByVal MyConnection_ As Settings.Connection, ByVal ParentMTikObject_ As MikroTikObjects)
            Parent = Parent_
            MyConnection = MyConnection_
            ParentMTikObject = ParentMTikObject_
        End Sub
    End Class
    ''' <summary>
    ''' String-only holder for the fields of one NAT rule. Disabled is kept as text rather than a
    ''' Boolean.
    ''' </summary>
    Friend Class NAT_Rule_Info
        Friend Comment As String = ""
        Friend Action As String = ""
        Friend Chain As String = ""
        Friend ToPorts As String = ""
        Friend DstPort As String = ""
        Friend Protocol As String = ""
        Friend SrcAddressList As String = ""
        Friend DstAddressList As String = ""
        Friend Disabled As String = ""
        Friend DstAddress As String = ""
        Friend SrcAddress As String = ""
        Friend ToAddresses As String = ""
        Public Sub New(ByVal Comment_ As String, ByVal Action_ As String,
                       ByVal Chain_ As String, ByVal ToPorts_ As String, ByVal DstPort_ As String, ByVal Protocol_ As String,
                       ByVal SrcAddressList_ As String, ByVal DstAddressList_ As String, ByVal Disabled_ As String, ByVal DstAddress_ As String, ByVal SrcAddress_ As String, ByVal ToAddresses_ As String)
            Comment = Comment_
            Action = Action_
            Chain = Chain_
            ToPorts = ToPorts_
            DstPort = DstPort_
            Protocol = Protocol_
            SrcAddressList = SrcAddressList_
            DstAddressList = DstAddressList_
            Disabled = Disabled_
            DstAddress = DstAddress_
            SrcAddress = SrcAddress_
            ToAddresses = ToAddresses_
        End Sub
    End Class
    ''' <summary>
    ''' Plain result holder with Finded, Pos, DstPos, PosID and Processed fields. PosID starts as an
    ''' empty string and the other fields start at their type defaults.
    ''' </summary>
    Friend Class FindedInfo
        Friend Finded As Boolean
        Friend Pos As Integer
        Friend DstPos As Integer
        Friend PosID As String = ""
        Friend Processed As Boolean
    End Class

End Class
End Namespace
