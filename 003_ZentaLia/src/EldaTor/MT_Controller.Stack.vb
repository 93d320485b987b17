' Router command helpers for this controller, most of them called from ProcessStack: firewall
' connection removal, address-list and static DNS cleanup, PPP disconnect, reboot and traffic-flow
' (NetFlow) setup. Some send at once under Parent.MTik.NetworkLock and read the reply with
' ReadToEnd. Others only add a length-encoded sentence to Parent.DelayedActions for a later
' writer. After each read, a lost connection ends the method with a log line.
Namespace ZentaLia
Partial Class MT_Controller

    ''' <summary>
    ''' Queues removal of every firewall connection that comes from the user's addresses.
    ''' </summary>
    Protected Friend Sub KILL_CONNECTIONS(Param As String, MyConnection As Settings.Connection)
        Try
            ' Param is a UsersArray index. Text that is not numeric, or an index out of range,
            ' throws, and the error is logged.
            Dim MuKa As Integer = CInt(Param)
            Dim Index As Integer = MyParams.MTikObjects.IndexOf(Parent)
            If UsersArray(MuKa).Billing.LinkedToTik3(MyConnection) Then
                Dim NeedConnectionClose As Boolean = False
                For I As Integer = 0 To UsersArray(MuKa).Autorize.IP_MAC.Count - 1
                    ' The table is read only if the user has an IP longer than 6 chars.
                    If Not UsersArray(MuKa).Autorize.IP_MAC(I).IP.Length > 6 Then Continue For
                    NeedConnectionClose = True
                    Exit For
                Next
                If Not NeedConnectionClose Then Exit Try

                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/firewall/connection/print", True)

                End SyncLock
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                ' The whole connection table is read once, then scanned for each qualifying IP.
                Dim connections As List(Of String) = Parent.MTik.ReadToEnd(True)
                If Parent.MTik.Connected Then
                    For I As Integer = 0 To UsersArray(MuKa).Autorize.IP_MAC.Count - 1
                        If UsersArray(MuKa).Autorize.IP_MAC(I).IP.Length > 6 Then
                            For Each ConL As String In connections

                                Dim ActC As MTRI = MTstackF.FindParams(ConL, Parent)
                                If ActC.src_address.StartsWith(UsersArray(MuKa).Autorize.IP_MAC(I).IP & ":") Then
                                    Dim sb As New Text.StringBuilder
                                    sb.Append(ReturnWithLen("/ip/firewall/connection/remove"))
                                    sb.Append(ReturnWithLen("=numbers=" & ActC.ID) & vbNullChar)
                                    Parent.DelayedActions.Add(sb)

                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub


    Protected Friend Sub KILL_CONNECTIONS2(Usr As User, MT_Obj As MikroTikObjects, MyConnection As Settings.Connection)
        Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the non-dynamic entries of address list Params(0). IDs are sent in comma-joined
    ''' batches of 64 per remove command, with a final batch for the rest. Example: 150 IDs give
    ''' removes of 64, 64 and 22. Listing uses Parent.MTik and removal uses MyTik; ProcessStack
    ''' passes Parent.MTik for both.
    ''' </summary>
    Protected Friend Sub REMOVE_LAN_LIST(Params() As String, MyTik As MikroTik)
        Try
            If Parent.MTik.Connected = False Then Exit Try
            Parent.MTik.TemporaryNoWriteAPIlogs = True
            SyncLock Parent.MTik.NetworkLock
                Parent.MTik.Send("/ip/firewall/address-list/print", False)
                Parent.MTik.Send("?=list=" & Params(0), False)
                Parent.MTik.Send("?=dynamic=false", False)
                Parent.MTik.Send("=.proplist=.id", True)
            End SyncLock
            Parent.MTik.TemporaryNoWriteAPIlogs = False
            Dim _Counter As Integer = 0
            Dim _sb As New Text.StringBuilder
            For Each _search In Parent.MTik.ReadToEnd
                Dim MTR As MTRI = MTstackF.FindParams_ID(_search)
                If MTR.ID.Length > 0 Then
                    _sb.Append(MTR.ID & ",")
                    _Counter += 1
                    ' A full batch is sent and the builder is cleared. TrimEnd drops the trailing
                    ' comma.
                    If _Counter >= 64 Then
                        If _sb.ToString.Length > 1 Then
                            Dim sendparams As New List(Of String)
                            sendparams.Add("/ip/firewall/address-list/remove")
                            sendparams.Add("=numbers=" & _sb.ToString.TrimEnd(CChar(",")))
                            MyTik.Send3(sendparams)
                            Dim ret As List(Of String) = MyTik.ReadToEnd()
                            If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                            _Counter = 0
                        End If

                        _sb.Length = 0

                    End If
                End If
            Next
            If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try

            If _sb.ToString.Length > 1 Then
                Dim sendparams As New List(Of String)
                sendparams.Add("/ip/firewall/address-list/remove")
                sendparams.Add("=numbers=" & _sb.ToString.TrimEnd(CChar(",")))
                MyTik.Send3(sendparams)
                Dim ret As List(Of String) = MyTik.ReadToEnd()
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
            End If


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same batching as REMOVE_LAN_LIST, applied to static DNS entries whose comment equals
    ''' Params(0). Removal names them with =.id=.
    ''' </summary>
    Protected Friend Sub REMOVE_DNS_LIST(Params() As String, MyTik As MikroTik)
        Try
            If Parent.MTik.Connected = False Then Exit Try
            Parent.MTik.TemporaryNoWriteAPIlogs = True
            SyncLock Parent.MTik.NetworkLock
                Parent.MTik.Send("/ip/dns/static/print", False)
                Parent.MTik.Send("?=comment=" & Params(0), False)
                Parent.MTik.Send("=.proplist=.id", True)
            End SyncLock
            Parent.MTik.TemporaryNoWriteAPIlogs = False
            Dim _Counter As Integer = 0
            Dim _sb As New Text.StringBuilder
            For Each _search In Parent.MTik.ReadToEnd
                Dim MTR As MTRI = MTstackF.FindParams_ID(_search)
                If MTR.ID.Length > 0 Then
                    _sb.Append(MTR.ID & ",")
                    _Counter += 1
                    If _Counter >= 64 Then
                        If _sb.ToString.Length > 1 Then
                            Dim sendparams As New List(Of String)
                            sendparams.Add("/ip/dns/static/remove")
                            sendparams.Add("=.id=" & _sb.ToString.TrimEnd(CChar(",")))
                            MyTik.Send3(sendparams)
                            Dim ret As List(Of String) = MyTik.ReadToEnd()
                            If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                            _Counter = 0
                        End If
                        _sb.Length = 0
                    End If
                End If
            Next
            If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try

            If _sb.ToString.Length > 1 Then
                Dim sendparams As New List(Of String)
                sendparams.Add("/ip/dns/static/remove")
                sendparams.Add("=.id=" & _sb.ToString.TrimEnd(CChar(",")))
                MyTik.Send3(sendparams)
                Dim ret As List(Of String) = MyTik.ReadToEnd()
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
            End If


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Queues removal of the active PPP session with ID Params(0).
    ''' </summary>
    Protected Friend Sub DISCONNECT(Params() As String, MyConnection As Settings.Connection, Optional Forced As Boolean = False)
        Try
            Dim Index As Integer = MyParams.MTikObjects.IndexOf(Parent)
            ' When Params(2) is numeric, it must equal this router's position in MTikObjects, or
            ' nothing is queued.
            If Params.Length > 2 Then
                If IsNumeric(Params(2)) Then
                    Dim MTObjIndex As Integer = CInt(Params(2))
                    If Not MTObjIndex = Index Then Exit Try
                End If
            End If

            ' A True Params(1) forces removal. Otherwise, or when Params(1) is missing, ProcessPPP
            ' or Forced is required. Text in Params(1) that CBool cannot parse throws, and the
            ' error is logged.
            If Params.Length > 1 Then
                If CBool(Params(1)) Then

                Else
                    If MyConnection.ProcessPPP Or Forced Then

                    Else
                        Exit Try
                    End If
                End If
            Else
                If Not (MyConnection.ProcessPPP Or Forced) Then
                    Exit Try
                End If
            End If
            Dim sb As New Text.StringBuilder
            sb.Append(ReturnWithLen("/ppp/active/remove"))
            sb.Append(ReturnWithLen("=.id=" & Params(0)) & vbNullChar)
            Parent.DelayedActions.Add(sb)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is sent while disconnected. After the reboot command, the reply is read and
    ''' ResetConnected is called on the client.
    ''' </summary>
    Protected Friend Sub REBOOT()
        Try
            If Parent.MTik.Connected Then
                Dim received2 As List(Of String)

                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/system/reboot", True)
                End SyncLock
                received2 = Parent.MTik.ReadToEnd
                Parent.MTik.ResetConnected()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Aligns the router's traffic-flow settings and target with this connection. A set is queued
    ''' when enabled state, timeouts or interfaces differ. Then the first target at this server is
    ''' corrected, further targets at it are removed, and one is added if none exists.
    ''' </summary>
    Protected Friend Sub CREATE_NETFLOW_TARGET(MyConnection As Settings.Connection)
        Try
            If MyConnection.NoCreateNetFlowTarget Then Exit Try
            Dim sb As New Text.StringBuilder
            If Parent.MTik.Connected Then
                Dim Index As Integer = MyParams.MTikObjects.IndexOf(Parent)
                Dim received2 As List(Of String)
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/traffic-flow/print", True)
                End SyncLock
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                received2 = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                Dim param As String = ""
                ' An empty traffic-flow reply ends the method, and targets are left untouched.
                If received2.Count = 0 Then
                    Exit Try
                End If
                param = received2(0)
                ' An empty interface list becomes "all". "all" mixed with other names is reduced
                ' to "all" alone, and NeedToResend_MikroTiks is raised when SVCc exists.
                If MyConnection.NetFlowInterface.Count = 0 Then MyConnection.NetFlowInterface.Add("all")
                Dim sParams As String = ""
                If MyConnection.NetFlowInterface.IndexOf("all") > -1 And MyConnection.NetFlowInterface.Count > 1 Then
                    MyConnection.NetFlowInterface.Clear()
                    MyConnection.NetFlowInterface.Add("all")
                    If Not IsNothing(ServiceBG_Core.SVCc) Then NeedToResend_MikroTiks = True
                End If
                ' Non-empty names are joined with commas, and the last comma is trimmed. Example:
                ' {"ether1","ether2"} gives interfaces=ether1,ether2.
                For Each tmpPart In MyConnection.NetFlowInterface
                    If tmpPart.Length > 0 Then sParams &= tmpPart & ","
                Next
                ' The set is queued if the reply lacks any of: enabled=true, a 2-minute active
                ' timeout, a 30-second inactive timeout, or the exact interfaces string.
                If Not param.Contains("enabled=true") Or
                    Not (param.Contains("active-flow-timeout=00:02:00") Or param.Contains("2m")) Or
                    Not (param.Contains("inactive-flow-timeout=00:00:30") Or
                         param.Contains("inactive-flow-timeout=30s")) Or
                    Not param.Contains("interfaces=" & sParams.TrimEnd(CChar(","))) Then
                    sb.Append(ReturnWithLen("/ip/traffic-flow/set"))
                    ' enabled is yes when UseNetFlow is on or GetTrafficAndSpeedFrom is 2.
                    sb.Append(ReturnWithLen("=enabled=" & If(MyConnection.UseNetFlow Or MyConnection.GetTrafficAndSpeedFrom = 2, "yes", "no")))
                    sb.Append(ReturnWithLen("=active-flow-timeout=00:02:00"))
                    sb.Append(ReturnWithLen("=inactive-flow-timeout=00:00:30"))
                    sb.Append(ReturnWithLen("=interfaces=" & sParams.TrimEnd(CChar(","))) & vbNullChar)
                    ' The sentence is queued on this router only.
                    Parent.DelayedActions.Add(sb)
                End If


                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/traffic-flow/target/print", True)
                End SyncLock
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                received2 = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                ' The collector address is Server_IP when it is 7 to 16 chars long, and
                ' GetMyFirstIP otherwise.
                Dim address As String = If(MyParams.Server_IP.Length > 6 And MyParams.Server_IP.Length < 17, MyParams.Server_IP, GetMyFirstIP)
                Dim BadParams As Boolean = False
                Dim port As Integer = MyConnection.FlowPort
                Dim ip As System.Drawing.Color = CheckIP(MyConnection.IP, True, -1, -1, False, -1, True)
                Dim CorrectedIP As New List(Of String)
                CorrectedIP.Add(MyConnection.IP)
                ' When the router IP fails CheckIP, the addresses resolved for the router address
                ' are added. The last CorrectedIP entry becomes src-address on RouterOS 7.
                If ip = Bad_Data_Color Then
                    Try
                        Dim IPList As String() = System.Net.Dns.GetHostEntry(MyConnection.ConnectionArray(MyConnection.PrevGoodIPind).Trim()).AddressList.Select(Function(x) x.ToString()).ToArray()
                        For Each IP2 As String In IPList
                            CorrectedIP.Add(IP2)
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
                ' A target without address is given dst-address:port instead, so older and newer
                ' entries compare the same way. Entries without ':' are skipped.
                For Each line As String In received2
                    Dim MT3 As MTRI = MTstackF.FindParams(line, Parent)
                    If MT3.address.Length = 0 Then
                        MT3.address = MT3.dst_address
                        If MT3.Port.Length > 0 Then MT3.address &= ":" & MT3.Port
                    End If

                    Dim params2() As String = MT3.address.Split(CChar(":"))
                    If params2.Length < 2 Then
                        Continue For
                    End If
                    Dim _version As Double = MT3.Version
                    ' Only targets at this server are touched. The first one is checked and
                    ' BadParams becomes True. Any later ones at the same address go to the remove
                    ' branch. CInt on a non-numeric port throws into the outer Catch.
                    If params2(0) = address Then
                        If Not BadParams Then
                            ' And binds tighter than Or, so the dst-address test applies only
                            ' before major version 6, and the src-address test only from 7.
                            If Not _version = 5 Or
                                    Not CInt(params2(1)) = port Or
                                    Not MT3.dst_address = address And (Not IsNothing(Parent.MTik.Ver) AndAlso Parent.MTik.Ver.MajorVer < 6) Or
                                    Not CorrectedIP.IndexOf(MT3.src_address) > -1 And (Not IsNothing(Parent.MTik.Ver) AndAlso Parent.MTik.Ver.MajorVer >= 7) Then
                                SyncLock Parent.MTik.NetworkLock
                                    Parent.MTik.Send("/ip/traffic-flow/target/set", False)
                                    Parent.MTik.Send("=numbers=" & MT3.ID, False)
                                    ' With an unknown version, GetOurIp sends the dst-address and
                                    ' port form. src-address is added only when the version is
                                    ' known and is 7 or later.
                                    If IsNothing(Parent.MTik.Ver) Then
                                        GoTo GetOurIp
                                    ElseIf Parent.MTik.Ver.MajorVer < 6 Then
                                        Parent.MTik.Send("=address=" & address & ":" & port, False)
                                    Else
GetOurIp:                               'new Ver 6
                                        Parent.MTik.Send("=dst-address=" & address, False)
                                        Parent.MTik.Send("=port=" & port, False)
                                        If Not IsNothing(Parent.MTik.Ver) AndAlso Parent.MTik.Ver.MajorVer >= 7 Then
                                            Try
                                                Parent.MTik.Send("=src-address=" & CorrectedIP(CorrectedIP.Count - 1), False)
                                            Catch ex As Exception
                                                ErrorToLog(ex)
                                            End Try
                                        End If
                                    End If
                                    Parent.MTik.Send("=version=5", True)

                                End SyncLock
                                received2 = Parent.MTik.ReadToEnd

                                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                                CheckFlowThreads()
                                BadParams = True
                            Else
                                BadParams = True
                            End If

                        Else
                            '+ _+ _+ удалить дубли!!-----
                            SyncLock Parent.MTik.NetworkLock
                                Parent.MTik.Send("/ip/traffic-flow/target/remove", False)
                                Parent.MTik.Send("=numbers=" & MT3.ID, True)
                            End SyncLock
                            received2 = Parent.MTik.ReadToEnd
                            If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                        End If

                    End If
                Next
                ' When no target points to this server, one is added with the same
                ' version-dependent fields.
                If Not BadParams Then
                    SyncLock Parent.MTik.NetworkLock
                        Parent.MTik.Send("/ip/traffic-flow/target/add", False)
                        If IsNothing(Parent.MTik.Ver) Then
                            GoTo GetOurIpAdd
                        ElseIf Parent.MTik.Ver.MajorVer < 6 Then
                            Parent.MTik.Send("=address=" & address & ":" & port, False)
                        Else
GetOurIpAdd:
                            Parent.MTik.Send("=dst-address=" & address, False)
                            Parent.MTik.Send("=port=" & port, False)
                            If Not IsNothing(Parent.MTik.Ver) AndAlso Parent.MTik.Ver.MajorVer >= 7 Then
                                Try
                                    Parent.MTik.Send("=src-address=" & CorrectedIP(CorrectedIP.Count - 1), False)
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            End If
                        End If
                        Parent.MTik.Send("=version=5", True)

                    End SyncLock
                    received2 = Parent.MTik.ReadToEnd
                    If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                    CheckFlowThreads()
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
