' Decides per user whether a simple queue should be created, and brings the router's static
' "BadHosts" firewall address list in line with the stored "BadHosts" LAN list. BadHostClass holds
' a SyncStates parent, a Connection and a MikroTikObjects, and its BadHost_EDIT_LAN_LIST uses the
' shared BadHostsNowLoadToTiks list, under a lock, as a per-GUID busy marker. When the stored
' list's LinkedToTik holds this connection's GUID or the value 12211221122112, the router's
' entries are read and passed with the stored text to Parent.EDIT_LAN_LIST. Otherwise every static
' BadHosts entry on the router is deleted in batches before that same call. The other classes only
' carry rule fields, and the enums name sync modes, mark kinds, rule kinds and traffic directions.
Imports ZentaLia.Settings
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports System.Text
Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Returns False only when the connection limits simple queues to connected users, the user is
    ''' both billing-connected and dial-in, and the user's ShortGUID is absent from ConnectedGUIDS.
    ''' Every other case falls through to True. VB's And evaluates both operands, so Usr.Billing and
    ''' Usr.Autorize are both read even when the first test is False.
    ''' </summary>
    Function CheckNeedCreateSimpleQueue(Usr As User, MyConnection As Connection)
        Try
            If MyConnection.SimpleQueuesWithOnlyConnectedUsers Then
                If Usr.Billing.Connected = True And Usr.Autorize.DialIn = True Then
                    If MyConnection.ConnectedGUIDS.IndexOf(Usr.Autorize.ShortGUID) < 0 Then
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception is logged and swallowed, so if any of these members fails to read, the
            ' user counts as eligible for a queue.
            ErrorToLog(ex)
        End Try
        Return True
    End Function


#Region "Classes"
    ''' <summary>
    ''' Plain result holder: flags start False, positions start at 0 and PosID starts as "" so it is
    ''' never Nothing.
    ''' </summary>
    Friend Class FindedInfo
        Friend Finded As Boolean
        Friend Pos As Integer
        Friend DstPos As Integer
        Friend PosID As String = ""
        Friend Processed As Boolean
    End Class
    ''' <summary>
    ''' Every string field defaults to "" and Passthrough to True, both at declaration and in the
    ''' optional constructor parameters. Callers can therefore pass only the named arguments they
    ''' need and get the same defaults.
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
        Public Sub New(Optional Chain_ As String = "", Optional SrcAddress_ As String = "", Optional DstAddress_ As String = "", Optional SrcAddressList_ As String = "", Optional DstAddressList_ As String = "", Optional PacketMark_ As String = "", Optional Action_ As String = "", Optional ActionValue_ As String = "", Optional Passthrough_ As Boolean = True, Optional Comment_ As String = "", Optional ConnectionState_ As String = "", Optional InInterface_ As String = "", Optional ConnectionMark_ As String = "")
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
    ''' <summary>
    ''' LI starts as "", LI_Hash_Int at 0 and IsHostA at False; nothing in this class keeps the hash
    ''' in step with LI.
    ''' </summary>
    Friend Class LAN_LIST_INFO_CLASS
        Friend LI As String = ""
        Friend LI_Hash_Int As ULong
        Friend IsHostA As Boolean
    End Class
    ''' <summary>
    ''' Unlike MangleInfo, every constructor argument is required. Disabled and the port fields are
    ''' kept as strings, as read, not as Boolean or numeric values.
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
        Public Sub New(Comment_ As String, Action_ As String, Chain_ As String, ToPorts_ As String, DstPort_ As String, Protocol_ As String, SrcAddressList_ As String, DstAddressList_ As String, Disabled_ As String, DstAddress_ As String, SrcAddress_ As String, ToAddresses_ As String)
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
    ''' The three fields are set only by the constructor and read by BadHost_EDIT_LAN_LIST without
    ''' Nothing checks.
    ''' </summary>
    Friend Class BadHostClass
        Friend Parent As SyncStates
        Friend MyConnection As Connection
        Friend ParentMTikObject As MikroTikObjects

        ''' <summary>
        ''' All the work, including the network exchange with the router, runs inside SyncLock
        ''' BadHostsNowLoadToTiks, so while one call runs, calls for any other connection wait at
        ''' the lock. The GUID entry also turns the call into a no-op when this connection's GUID is
        ''' already registered.
        ''' </summary>
        Sub BadHost_EDIT_LAN_LIST()
            Dim MyRouterList As New List(Of MTRI)
            Try
                Dim BadHosts_list As LanListInfo
                SyncLock BadHostsNowLoadToTiks
                    If BadHostsNowLoadToTiks.IndexOf(MyConnection.GUID) < 0 Then
                        BadHostsNowLoadToTiks.Add(MyConnection.GUID)
                        ' When no stored "BadHosts" list is found, the method does nothing beyond
                        ' the GUID bookkeeping.
                        BadHosts_list = FindIndexCore.FindLanIndex2("BadHosts")
                        If IsNothing(BadHosts_list) = False Then
                            ' Either membership test selects the read-and-reconcile branch;
                            ' otherwise the router's entries are deleted. VB's Or does not
                            ' short-circuit, so both IndexOf calls always run.
                            If BadHosts_list.LinkedToTik.IndexOf(MyConnection.GUID) > -1 Or BadHosts_list.LinkedToTik.IndexOf(12211221122112) > -1 Then
                                Dim MikroTik As New MikroTik(MyConnection.GUID)
                                MikroTik.ParentGUID = MyConnection.GUID
                                Try
                                Dim Proxy_ As Net.Sockets.TcpClient = MikroTik.ConnectToMikroTik
                                If IsNothing(Proxy_) = False Then
                                    If MikroTik.Login(MyConnection.Login, MyConnection.Pass) Then
                                        Dim StartedTime As Date = Now

                                        ' The logging flag is raised only while the query words
                                        ' are sent and is reset before the reply is read.
                                        MikroTik.TemporaryNoWriteAPIlogs = True
                                        MikroTik.Send("/ip/firewall/address-list/print")
                                        MikroTik.Send("=.proplist=.id,address,list,disabled,comment")
                                        ' RouterOS API query words: the two ?= conditions select
                                        ' static entries in list BadHosts, and ?#& combines them
                                        ' with AND. In this file the True argument is passed only
                                        ' with the final word of each command.
                                        MikroTik.Send("?=dynamic=false")
                                        MikroTik.Send("?=list=BadHosts")
                                        MikroTik.Send("?#&", True)
                                        MikroTik.TemporaryNoWriteAPIlogs = False

                                        Dim lastAddress As String
                                        Dim ThisRule As MTRI
                                        Dim ScriptRules As New List(Of MTRI)
                                        Dim Result As List(Of String) = MikroTik.ReadToEnd
                                        ' ReadToEnd can return after the link has dropped. Exit
                                        ' Sub still runs the inner Finally and the outer Finally,
                                        ' so the GUID marker is always cleared.
                                        If MikroTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MikroTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                            Exit Sub
                                        End If
                                        For Each RuleString In Result
                                            ' Each reply line becomes one MTRI holding the
                                            ' requested properties; nothing is filtered or
                                            ' deduplicated here.
                                            ThisRule = FindParams_AddressList(RuleString)
                                            MyRouterList.Add(ThisRule)
                                        Next
                                        Dim ProcessedTime As Single = (Now - StartedTime).TotalSeconds
                                        If MikroTik.Connected = True Then
                                            MikroTik.Close()
                                            ' The router session is closed first, then the
                                            ' collected entries go to Parent.EDIT_LAN_LIST with
                                            ' the stored list's LanText and GUID. The list name
                                            ' fills both of the first two array slots.
                                            Parent.EDIT_LAN_LIST({"BadHosts", "BadHosts", BadHosts_list.LanText, BadHosts_list.GUID}, MyRouterList, MyConnection, ParentMTikObject)
                                            BadHostsNowLoadToTiks.Remove(MyConnection.GUID)
                                        End If
                                        lastAddress = ""
                                    End If
                                End If
                                Finally
                                    If MikroTik.Connected Then MikroTik.Close()
                                End Try
                            Else
                                Dim MikroTik As New MikroTik(MyConnection.GUID)
                                MikroTik.ParentGUID = MyConnection.GUID
                                Try
                                Dim Proxy_ As Net.Sockets.TcpClient = MikroTik.ConnectToMikroTik
                                If IsNothing(Proxy_) = False Then
                                    If MikroTik.Login(MyConnection.Login, MyConnection.Pass) Then
                                        Dim StartedTime As Date = Now
                                        MikroTik.TemporaryNoWriteAPIlogs = True
                                        MikroTik.Send("/ip/firewall/address-list/print")
                                        ' Only .id is requested, because on this path the entries
                                        ' are only deleted and never compared.
                                        MikroTik.Send("=.proplist=.id")
                                        MikroTik.Send("?=dynamic=false")
                                        MikroTik.Send("?=list=BadHosts")
                                        MikroTik.Send("?#&", True)
                                        MikroTik.TemporaryNoWriteAPIlogs = False
                                        Dim StringForRemove As New Text.StringBuilder
                                        Dim lastAddress As String
                                        Dim ThisRule As MTRI
                                        Dim ScriptRules As New List(Of MTRI)
                                        Dim Result As List(Of String) = MikroTik.ReadToEnd
                                        If MikroTik.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & MikroTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                            Exit Sub
                                        End If
                                        For Each RuleString In Result
                                            ThisRule = FindParams(RuleString)
                                            ' IDs are batched while the builder holds fewer than
                                            ' 1024 characters. With 4-character items like "*1A,",
                                            ' 256 items bring it to exactly 1024. Item 257 then
                                            ' triggers a remove of those 256 and starts the next
                                            ' batch.
                                            If StringForRemove.Length < 1024 Then
                                                StringForRemove.Append(ThisRule.ID & ",")
                                            Else
                                                MikroTik.Send("/ip/firewall/address-list/remove")
                                                ' TrimEnd drops the trailing comma, so "*1,*2," is
                                                ' sent as the comma-separated "*1,*2".
                                                MikroTik.Send("=numbers=" & StringForRemove.ToString.TrimEnd(","), True)
                                                Dim Result1 As List(Of String) = MikroTik.ReadToEnd()
                                                If MikroTik.Connected = False Then
                                                    WriteToLog("[dbg] Connection lost to '" & MikroTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                                    Exit Sub
                                                End If
                                                StringForRemove.Clear()
                                                ' The ID that triggered the flush starts the new
                                                ' batch, so it is not skipped.
                                                StringForRemove.Append(ThisRule.ID & ",")
                                            End If
                                        Next
                                        ' Sends the last partial batch. An empty reply leaves the
                                        ' builder empty, so no remove command is sent at all.
                                        If StringForRemove.Length > 0 Then
                                            MikroTik.Send("/ip/firewall/address-list/remove")
                                            MikroTik.Send("=numbers=" & StringForRemove.ToString.TrimEnd(","), True)
                                            Dim Result2 As List(Of String) = MikroTik.ReadToEnd()
                                            If MikroTik.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & MikroTik.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                                Exit Sub
                                            End If
                                            StringForRemove.Clear()
                                        End If
                                        Dim ProcessedTime As Single = (Now - StartedTime).TotalSeconds
                                        If MikroTik.Connected = True Then
                                            MikroTik.Close()
                                            ' MyRouterList is never filled on this path, so
                                            ' EDIT_LAN_LIST receives an empty router list after
                                            ' the deletions.
                                            Parent.EDIT_LAN_LIST({"BadHosts", "BadHosts", BadHosts_list.LanText, BadHosts_list.GUID}, MyRouterList, MyConnection, ParentMTikObject)
                                            BadHostsNowLoadToTiks.Remove(MyConnection.GUID)
                                        End If
                                        lastAddress = ""
                                    End If
                                End If
                                Finally
                                    If MikroTik.Connected Then MikroTik.Close()
                                End Try
                            End If
                        End If
                    End If
                End SyncLock
            Catch ex As Exception
                ErrorToLog(ex)
            Finally
                ' Runs on every exit, including the no-op and early-return paths. List.Remove just
                ' returns False when the GUID was already removed at the end of a branch, and the
                ' empty Catch keeps a failure here from escaping.
                Try
                    SyncLock BadHostsNowLoadToTiks
                        BadHostsNowLoadToTiks.Remove(MyConnection.GUID)
                    End SyncLock
                Catch

                End Try
            End Try
        End Sub

        Sub New(Parent_ As SyncStates, MyConnection_ As Connection, ParentMTikObject_ As MikroTikObjects)
            Parent = Parent_
            MyConnection = MyConnection_
            ParentMTikObject = ParentMTikObject_
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Members take values from 0 upward in declaration order, e.g. OnlyQueueTree = 0 through
    ''' OnlyLansLists = 5. If these values are ever stored as numbers, inserting a member would
    ''' shift the later ones.
    ''' </summary>
    Friend Enum SyncActions
        OnlyQueueTree
        OnlyFirewallFilters
        OnlyNAT
        OnlyAdrList
        OnlyPools
        OnlyLansLists
    End Enum

    Friend Enum GetMangleForBallanceInfo
        MarkConnection
        MarkPacket
    End Enum

    Friend Enum RuleTypeInfo
        Main
        Turbo
        Credit
        Blocked
    End Enum

    Friend Enum TrafficDirection
        Up
        Down
    End Enum
End Class
End Namespace
