' Reconciles a router's LAN-balance firewall mangle rules and default routes with the balance
' interfaces set on a connection, and brings one PPP secret in line with the billing user it
' belongs to. ProcessLanBallance reads the mangle and route tables. It queues mangle and route
' removals and edits as API sentences, sends route add/set commands at once, and hands the queue
' to ProcessDelayed at the end. GetRouteGateway picks the gateway for each route it writes.
' CheckPPP compares one parsed secret with the user's data and appends set, unset or remove
' sentences to the caller's tmpDelayedActions list, using RemovePPP for removal. Every queued
' sentence is a run of ReturnWithLen words whose last word ends in vbNullChar.
Imports ZentaLia.Core_Base

Namespace ZentaLia
    Partial Class SyncStates


        ''' <summary>
        ''' The early Exit Sub statements inside the Try skip ProcessDelayed at the end, so nothing
        ''' queued in mangleDL is sent on those paths. AdrS and InterfM are parsed address and
        ''' interface lists, and they are only passed on to GetRouteGateway.
        ''' </summary>
        Public Sub ProcessLanBallance(ByVal MyTik As MikroTik, ByVal AdrS As List(Of MTRI), ByVal InterfM As List(Of MTRI), ByVal MyConnection As Settings.Connection)

            ' Each StringBuilder here holds one complete API sentence of length-prefixed words
            ' ending in vbNullChar. Removals and set/unset edits collect here and run together
            ' after all the passes, while route add/set commands are sent immediately.
            Dim mangleDL As New List(Of System.Text.StringBuilder)
            Try
                ' Both UseOutBalance and ProcessMangle must be on before any balance rule is read
                ' or changed.
                If Not MyConnection.UseOutBalance Then Exit Sub
                If Not MyConnection.ProcessMangle Then Exit Sub 'dla zapewnienia dzialania allow_stary

                ' API logging is switched off only for this large print and switched back on
                ' before the reply is read.
                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/firewall/mangle/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                ' MyMangleRAW is not declared in this method, so the raw mangle listing is stored
                ' on the instance rather than in a local.
                MyMangleRAW = MyTik.ReadToEnd(False)


                ' The connection state is checked after the read because a lost link shows up as
                ' Connected being false once ReadToEnd returns.
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If


                Dim DstAddressInt As Long = ConvertIPtoINT2(MyParams.Server_IP)
                Dim MustInvert As Boolean = Not ((ConvertIPtoINT2("10.0.0.0") <= DstAddressInt And DstAddressInt <= ConvertIPtoINT2("10.255.255.255")) _
                                Or (ConvertIPtoINT2("172.16.0.0") <= DstAddressInt And DstAddressInt <= ConvertIPtoINT2("172.31.255.255")) _
                                Or (ConvertIPtoINT2("192.168.0.0") <= DstAddressInt And DstAddressInt <= ConvertIPtoINT2("192.168.255.255")) _
                                Or (ConvertIPtoINT2("100.64.0.0") <= DstAddressInt And DstAddressInt <= ConvertIPtoINT2("100.127.255.255")))

                MyTik.TemporaryNoWriteAPIlogs = True
                MyTik.Send("/ip/route/print", True)
                MyTik.TemporaryNoWriteAPIlogs = False
                Dim RoutesRAW As List(Of String) = MyTik.ReadToEnd(False)
                If Not MyTik.Connected Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If

                ' If either listing is Nothing, no pass runs, but ProcessDelayed is still reached
                ' with an empty queue.
                If Not IsNothing(MyMangleRAW) And Not IsNothing(RoutesRAW) Then
                    Dim MangleM As List(Of MTRI) = MTstackF.GetMTRI(MyMangleRAW, Back_MT_Controller.Parent)
                    Dim RouteM As List(Of MTRI) = MTstackF.GetMTRI(RoutesRAW, Back_MT_Controller.Parent)



                    'LAN BALLANCE PROCESSING PART ---------------------------------------------------------------------
                    Dim CheckMark As New List(Of String)
                    ' Only interfaces that are both WAN and visible produce marks. Each gets three
                    ' comment names, and only the MARK_ form goes into CheckMark, which drives the
                    ' route pass and the final mangle pass. Example: ether2 yields
                    ' "..._LanBallance_ether2", "..._LanBallanceConnection_ether2" and
                    ' "..._LanBallance_MARK_ether2".
                    For i As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                        Try
                            If MyConnection.InterfaceBallance(i).IsWAN And MyConnection.InterfaceBallance(i).IsVisible Then
                                Dim LanBallanceSearch_Mark As String = "MikroBILL_LanBallance_" & MyConnection.InterfaceBallance(i).InterfaceName
                                Dim LanBallanceSearch_Con As String = "MikroBILL_LanBallanceConnection_" & MyConnection.InterfaceBallance(i).InterfaceName
                                Dim LanBallanceSearch_Mark_NEW As String = "MikroBILL_LanBallance_MARK_" & MyConnection.InterfaceBallance(i).InterfaceName

                                CheckMark.Add(LanBallanceSearch_Mark_NEW)
                                Dim HaveUnTouch As Boolean = False
                                Dim ConnectionUnTouch As Boolean = False

                                ' The whole mangle list is scanned once for every WAN interface,
                                ' so the same remove or set sentence can be queued once per
                                ' interface.
                                For Each lb As MTRI In MangleM
                                    If lb.Comment.StartsWith("MikroBILL_LanBallance_") Then
                                        'Wykasowanie marek dla interface'ow ktore zostaly usuniete
                                        If lb.Comment = LanBallanceSearch_Mark Or lb.Comment = LanBallanceSearch_Con Then
                                            HaveUnTouch = True
                                        Else
                                            ' The interface name is whatever follows the prefix. A
                                            ' rule is kept if any configured interface of that
                                            ' name is WAN, whether visible or not. Otherwise it is
                                            ' queued for removal: "..._LanBallance_ether5" with no
                                            ' WAN ether5 is removed.
                                            Dim InterfaceName As String = ""
                                            InterfaceName = lb.Comment.Replace("MikroBILL_LanBallance_", "")

                                            For i2 As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                                                If MyConnection.InterfaceBallance(i2).InterfaceName = InterfaceName And MyConnection.InterfaceBallance(i2).IsWAN Then
                                                    GoTo outlbn11
                                                End If
                                            Next
                                            Dim mangleConnsb As New System.Text.StringBuilder
                                            mangleConnsb.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                                            mangleConnsb.Append(ReturnWithLen("=numbers=" & lb.ID) & vbNullChar)
                                            mangleDL.Add(mangleConnsb)
                                        End If
' Kept rules and rules just queued for removal both fall through to the dst-address adjustment.
outlbn11:

                                        If Not MustInvert Then
                                            If lb.dst_address <> "!" & MyParams.Server_IP And MyParams.Server_IP.Length > 6 And MyParams.Server_IP.Length < 16 Then
                                                Dim mangleConnsb As New System.Text.StringBuilder
                                                mangleConnsb.Append(ReturnWithLen("/ip/firewall/mangle/set"))
                                                mangleConnsb.Append(ReturnWithLen("=numbers=" & lb.ID))
                                                mangleConnsb.Append(ReturnWithLen("=dst-address=!" & MyParams.Server_IP) & vbNullChar)
                                                mangleDL.Add(mangleConnsb)
                                            End If
                                        Else
                                            ' With a public server address, any dst-address on the
                                            ' rule is cleared instead of being negated.
                                            If lb.dst_address.Length > 0 Then
                                                Dim mangleConnsb As New System.Text.StringBuilder
                                                mangleConnsb.Append(ReturnWithLen("/ip/firewall/mangle/unset"))
                                                mangleConnsb.Append(ReturnWithLen("=.id=" & lb.ID))
                                                mangleConnsb.Append(ReturnWithLen("=value-name=dst-address") & vbNullChar)
                                                mangleDL.Add(mangleConnsb)
                                            End If
                                        End If
                                    ElseIf lb.Comment.StartsWith("MikroBILL_LanBallanceConnection_") Then
                                        'Wykasowanie marek dla interface'ow ktore zostaly usuniete
                                        If lb.Comment = LanBallanceSearch_Con Then
                                            ConnectionUnTouch = True
                                        Else
                                            Dim InterfaceName As String = ""
                                            InterfaceName = lb.Comment.Replace("MikroBILL_LanBallanceConnection_", "")

                                            For i2 As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                                                If MyConnection.InterfaceBallance(i2).InterfaceName = InterfaceName And MyConnection.InterfaceBallance(i2).IsWAN Then
                                                    GoTo outlbn1
                                                End If
                                            Next
                                            Dim mangleConnsb As New System.Text.StringBuilder
                                            mangleConnsb.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                                            mangleConnsb.Append(ReturnWithLen("=numbers=" & lb.ID) & vbNullChar)
                                            mangleDL.Add(mangleConnsb)
                                        End If
                                    End If
' The jump from the interface search lands here for connection rules whose interface is still WAN,
' and control simply moves to the next rule.
outlbn1:
                                Next
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Next


                    ' When routes are not managed, the route pass is skipped and only the final
                    ' mangle cleanup runs.
                    If Not MyConnection.ProcessRoutes Then GoTo lbn1

                    ' One default route is kept per CheckMark entry, and its comment and routing
                    ' mark/table both equal the MARK_ name.
                    For i = 0 To CheckMark.Count - 1
                        Try



                            ' The gateway is worked out before the scan so the existing route can
                            ' be compared with it.
                            Dim GW As String = GetRouteGateway(CheckMark, InterfM, AdrS, RouteM, i, MyConnection, MyTik)
                            Dim editID As String = ""
                            Dim RUpdate As Boolean = False
                            'route update-----------------------------------------

                            For Each rb As MTRI In RouteM
                                ' Routes are matched by their comment. Only routes commented with
                                ' a current MARK_ name are edited; others with the balance prefix
                                ' become candidates for removal.
                                If rb.Comment.StartsWith("MikroBILL_LanBallance_") Then
                                    If CheckMark(i) = rb.Comment Then
                                        'edytuj with out add'
                                        rb.Gateway = Split(rb.Gateway, " reachable")(0)
                                        rb.Gateway = Split(rb.Gateway, " unreachable")(0)
                                        rb.Gateway = Split(rb.Gateway, " inactive")(0)

                                        ' A differing gateway leaves the scan at once and turns
                                        ' the command below into a set on that route. An equal
                                        ' gateway skips straight to the next mark, so nothing is
                                        ' sent for it.
                                        If rb.Gateway <> GW Then
                                            RUpdate = True
                                            editID = rb.ID
                                            GoTo nextroute
                                        End If

                                        GoTo nextmark
                                    Else
                                        Dim tmpId As Integer = InStrRev(CheckMark(i), "_")
                                        Dim tm As String = ""
                                        If tmpId - 2 > 0 Then
                                            tm = Mid(CheckMark(i), tmpId + 1)
                                        End If


                                        ' A balance route whose comment names no current mark is
                                        ' queued for removal. Because this runs for every mark,
                                        ' the same route can be queued several times.
                                        If CheckMark.IndexOf(rb.Comment) = -1 Then
                                            Dim routesb As New System.Text.StringBuilder
                                            routesb.Append(ReturnWithLen("/ip/route/remove"))
                                            routesb.Append(ReturnWithLen("=numbers=" & rb.ID) & vbNullChar)
                                            mangleDL.Add(routesb)
                                        End If
                                    End If
                                End If
                            Next
                            '---------------------------------------------------
nextroute:

                            ' The command is a set when a matching route with a different gateway
                            ' was found, and an add when no matching route exists. A matching
                            ' route with the same gateway never reaches this point.
                            Dim command As New List(Of String)
                            command.Add("/ip/route/" & If(RUpdate, "set", "add"))
                            If RUpdate Then command.Add("=.id=" & editID)
                            command.Add("=distance=1")
                            command.Add("=dst-address=0.0.0.0/0")
                            command.Add("=gateway=" & GW)

                            ' RouterOS versions reported as 700 or higher by Ver_INT use
                            ' routing-table instead of routing-mark. When Ver is Nothing the older
                            ' routing-mark word is kept.
                            Dim rt As String = "=routing-mark="
                            If Not IsNothing(MyTik.Ver) Then
                                If MyTik.Ver.Ver_INT >= 700 Then
                                    rt = "=routing-table="
                                End If
                            End If

                            command.Add(rt & CheckMark(i))
                            command.Add("=comment=" & CheckMark(i))
                            ' Send3 sends the route sentence immediately rather than queuing it.
                            ' The reply is read to keep the stream in step but is not inspected.
                            MyTik.Send3(command)


                            Dim Responce As List(Of String) = MyTik.ReadToEnd(False)
                            If Not MyTik.Connected Then
                                WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                ' Leaving here skips ProcessDelayed, so any mangle or route
                                ' removals already queued are not sent.
                                Exit Sub
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
' The jump for a route that already has the right gateway lands after the Try, skipping the
' add/set for that mark.
nextmark:
                    Next
lbn1:
                    ' Final pass: a balance mangle rule whose MARK_ name is not in CheckMark is
                    ' removed. For example, "MikroBILL_LanBallance_ether2" looks up
                    ' "MikroBILL_LanBallance_MARK_ether2".
                    For Each lb As MTRI In MangleM
                        If lb.Comment.StartsWith("MikroBILL_LanBallance_") Then

                            Dim LanBallanceSearch_Mark_NEW As String = ""
                            LanBallanceSearch_Mark_NEW = lb.Comment.Replace("MikroBILL_LanBallance_", "MikroBILL_LanBallance_MARK_")

                            If CheckMark.IndexOf(LanBallanceSearch_Mark_NEW) = -1 Then
                                Dim mangleConnsb As New System.Text.StringBuilder
                                mangleConnsb.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                                mangleConnsb.Append(ReturnWithLen("=numbers=" & lb.ID) & vbNullChar)
                                mangleDL.Add(mangleConnsb)
                            End If

                            ' In the new balance mode, any src-address-list on a balance rule is
                            ' also cleared, whether or not the rule was just queued for removal.
                            If NEW_BALLANCE_MODE Then
                                If lb.src_address_list.Length > 0 Then
                                    Dim mangleConnsb As New System.Text.StringBuilder
                                    mangleConnsb.Append(ReturnWithLen("/ip/firewall/mangle/unset"))
                                    mangleConnsb.Append(ReturnWithLen("=.id=" & lb.ID))
                                    mangleConnsb.Append(ReturnWithLen("=value-name=src-address-list") & vbNullChar)
                                    mangleDL.Add(mangleConnsb)
                                End If
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' This runs after the body finishes or after a caught exception, not after any of the
            ' early Exit Sub paths.
            ProcessDelayed(mangleDL)
        End Sub
        ''' <summary>
        ''' The gateway for CheckMark(i) is chosen in this order: the interface's configured gateway
        ''' option, then the interface name for point-to-point interface types, then a value derived
        ''' from the interface's addresses. If none applies, the interface name itself is returned.
        ''' </summary>
        Public Function GetRouteGateway(ByVal CheckMark As List(Of String), ByVal InterfM As List(Of MTRI), ByVal AdrS As List(Of MTRI), ByVal RouteM As List(Of MTRI), ByVal i As Integer, ByVal MyConnection As ZentaLia.Settings.Connection, ByVal MyTik As MikroTik) As String
            Dim GW As String = ""
            Try
                Dim InterfaceName As String = ""
                ' Removing the MARK_ prefix gives back the interface name used in the settings,
                ' interface and address lists.
                InterfaceName = CheckMark(i).Replace("MikroBILL_LanBallance_MARK_", "")

                For i2 As Integer = MyConnection.InterfaceBallance.Count - 1 To 0 Step -1
                    If MyConnection.InterfaceBallance(i2).InterfaceName = InterfaceName Then
                        If MyConnection.InterfaceBallance(i2).GatewayOption = 1 Then
                            Return InterfaceName
                        ElseIf MyConnection.InterfaceBallance(i2).GatewayOption = 2 Then
                            If MyConnection.InterfaceBallance(i2).GatewayIP.Length > 6 Then
                                If Not IsNothing(MyTik.Ver) Then
                                    ' The two version parts are tested separately: the major
                                    ' version must be at least 6 and the minor version above 30.
                                    If MyTik.Ver.MajorVer >= 6 And MyTik.Ver.MinorVer > 30 Then
                                        Return MyConnection.InterfaceBallance(i2).GatewayIP & "%" & InterfaceName
                                    End If
                                End If
                                Return MyConnection.InterfaceBallance(i2).GatewayIP
                            Else
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' The interface name is the fallback result when no address below supplies
                ' something better.
                GW = InterfaceName


                ' If the interface's type text contains any of these tunnel or dial types, the
                ' interface name is returned unchanged.
                For i2 As Integer = InterfM.Count - 1 To 0 Step -1
                    If InterfM(i2).Name = InterfaceName Then
                        If InterfM(i2).Type.Contains("async") Or InterfM(i2).Type.Contains("l2tp") Or InterfM(i2).Type.Contains("ovpn") Or InterfM(i2).Type.Contains("pppoe") Or InterfM(i2).Type.Contains("pptp") Or InterfM(i2).Type.Contains("sstp") Then
                            GoTo nextroutes
                        End If
                    End If
                Next

                ' Addresses on this interface are searched from the end. A /32 address sets GW to
                ' its Network and the search goes on, so an earlier entry can still replace it.
                ' The first other address with a prefix ends the search.
                For i2 As Integer = AdrS.Count - 1 To 0 Step -1
                    If AdrS(i2).InterfaceName = InterfaceName Then
                        If AdrS(i2).address.Contains("/") Then
                            If Not AdrS(i2).address.Contains("/32") Then
                                Dim LocalAddress() As String = AdrS(i2).Network.Split(CChar("."))
                                ' A network that is not four dotted parts, or whose last part is
                                ' not numeric, stops the search and leaves GW as it was.
                                If LocalAddress.Length <> 4 Then Exit For
                                If Not IsNumeric(LocalAddress(3)) Then Exit For

                                ' An existing route through this interface with a non-empty
                                ' gateway wins, and its gateway text is returned as it stands.
                                For i3 As Integer = RouteM.Count - 1 To 0 Step -1
                                    If RouteM(i3).GatewayInterface = InterfaceName Then
                                        If RouteM(i3).Gateway.Length > 0 Then
                                            GW = RouteM(i3).Gateway
                                            GoTo nextroutes
                                        End If
                                    End If
                                Next

                                If Not IsNothing(MyTik.Ver) Then
                                    If MyTik.Ver.MajorVer >= 6 And MyTik.Ver.MinorVer > 30 Then
                                        GW = LocalAddress(0) & "." & LocalAddress(1) & "." & LocalAddress(2) & "." & CInt(LocalAddress(3)) + 1 & "%" & InterfaceName
                                        GoTo rtok
                                    End If
                                End If

                                GW = LocalAddress(0) & "." & LocalAddress(1) & "." & LocalAddress(2) & "." & CInt(LocalAddress(3)) + 1
rtok:
                                Exit For
                            Else
                                GW = AdrS(i2).Network
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
' The label lies outside the Try, so the early jumps and the exception path all return whatever GW
' holds at that moment.
nextroutes:
            Return GW
        End Function
        ''' <summary>
        ''' The secret is removed by its .id. CheckPPP passes the parsed record's ID here, despite
        ''' the parameter name. Nothing is queued when ProcessPPP2 is off or the value is Nothing or
        ''' empty.
        ''' </summary>
        Public Sub RemovePPP(ByVal Name As String, ByVal MyConnection As Settings.Connection, ByRef tmpDelayedActions As List(Of System.Text.StringBuilder))
            Try
                If Not MyConnection.ProcessPPP2 Then Exit Sub
                If Not IsNothing(Name) Then
                    If Name.Length > 0 Then
                        Dim pppdelsetsb As New System.Text.StringBuilder
                        pppdelsetsb.Append(ReturnWithLen("/ppp/secret/remove"))
                        pppdelsetsb.Append(ReturnWithLen("=.id=" & Name) & vbNullChar)
                        tmpDelayedActions.Add(pppdelsetsb)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub
        ''' <summary>
        ''' RV is one raw secret record. The function returns False when the secret can't be tied to
        ''' a user and address, returns True early when the secret already matches, and otherwise
        ''' returns True after queuing changes into tmpDelayedActions, including after a logged
        ''' exception.
        ''' </summary>
        Public Function CheckPPP(ByVal RV As String, ByVal MyConnection As Settings.Connection, ByRef tmpDelayedActions As List(Of System.Text.StringBuilder)) As Boolean
            Try
                Dim CurMT As MTRI = MTstackF.FindParams(RV)

                ' GetStartIndex supplies the index hint in element 0 and the short GUID in element
                ' 1. A GUID of -1 or lower means the comment carried none.
                Dim LongIND As Long() = GetStartIndex(CurMT.Comment)
                Dim shortGUID As Long = LongIND(1)
                Dim IndexPPP As Integer = CInt(LongIND(0))
                Dim IndexIP As Integer = -1
                Dim Finded As User = Nothing
                If shortGUID > -1 Then
                    Finded = FindIndexCore.FindUSRindexFromShortGUID(shortGUID, IndexPPP, MyConnection, IndexPPP)
                Else
                    ' Without a GUID the user is looked up by name hash. An unmatched secret whose
                    ' comment lacks "(MikroB" returns False. Every other case on this branch,
                    ' matched or not, goes on to removal.
                    Finded = FindIndexCore.FindUSRindex2I(CurMT.NameIntHash, UsersOnThisTik, MyConnection.GUID <> 0, MyConnection.RemoveArchivePPP, IndexPPP)
                    If IsNothing(Finded) Then
                        If Not CurMT.Comment.Contains("(MikroB") Then Return False
                    End If
                    GoTo RemovePPPart
                End If


                If Not IsNothing(Finded) Then
                    ' A negative Ind on the found user returns False with nothing queued.
                    If Finded.Ind < 0 Then Return False
                    ' A user not linked to this connection has the secret removed.
                    Dim DialIN As Boolean = Finded.Billing.LinkedToTik3(MyConnection)
                    If Not DialIN Then GoTo RemovePPPart

                    Dim Ind As Integer = -1
                    ' The peer is found by the secret's remote address. Ind is 0 for the user's
                    ' primary entry, and other values choose the peer's additional credentials
                    ' below.
                    Dim activepeer3 As Settings.IP_MAC_Info = FindIndexCore.FindIPIndex2(Finded, CurMT.remote_address2, Ind)

                    If Not IsNothing(activepeer3) Then
                        ' The peer records the secret ID and a found flag against this
                        ' connection's GUID before any comparison, so this happens even when the
                        ' secret is later rewritten.
                        activepeer3.SetPPPUsersID(CurMT.ID, MyConnection.GUID)
                        activepeer3.SetFindedPPP(True, MyConnection.GUID)
                    Else
                        Return False
                    End If

                    ' Access is granted when billing is on or the user has friendly access.
                    ' PPPAccessRespnseTEXTb/B then hold the wanted disabled value, "yes" only
                    ' without access. Tariffs with AccessWhenBlocked, or connections with
                    ' ProcessPPP off, force it back to "no".
                    Dim PPPAccessRespnse As Boolean = Finded.Billing.StatusON Or IsFriendlyAccess(Finded)

                    Dim PPPAccessRespnseTEXTb As String = "no"
                    Dim PPPAccessRespnseB As Boolean = False
                    Dim PPPmessed As Boolean = False
                    If Not PPPAccessRespnse Then
                        PPPAccessRespnseTEXTb = "yes"
                        PPPAccessRespnseB = True
                    End If

                    If Finded.Billing.Tarif.AccessWhenBlocked Or Not MyConnection.ProcessPPP Then
                        PPPAccessRespnseTEXTb = "no"
                        PPPAccessRespnseB = False
                    End If
                    ' A user without dial-in permission has the secret removed.
                    If Not Finded.Autorize.DialIn Then GoTo RemovePPPart
                    Dim RealFM_Login2 As String = ""
                    Dim RealFM_Pass2 As String = ""
                    If Ind = 0 Then
                        RealFM_Login2 = Finded.Autorize.Login
                        RealFM_Pass2 = Finded.Autorize.Pass
                    Else
                        RealFM_Login2 = activepeer3.AdditionalCrendential.Login
                        RealFM_Pass2 = activepeer3.AdditionalCrendential.Pass
                    End If

                    Dim LocalGW2 As String = ""
                    ' A local gateway is only computed for peers whose RealIP is longer than 6
                    ' characters. Otherwise it stays empty.
                    If activepeer3.RealIP.Length > 6 Then
                        LocalGW2 = GetGatewayIP(activepeer3)
                    End If
                    Dim RealFM_Comment2 As String = GetComment(Finded, True) & " (EldaTor)"

                    Dim PPPzmiana2 As Boolean = False


                    ' Without a usable local gateway, shorter than 7 characters, any local and
                    ' remote address already on the secret are cleared.
                    If CurMT.local_address.Length > 0 And LocalGW2.Length < 7 Then
                        Dim polegnijsb As New System.Text.StringBuilder
                        polegnijsb.Append(ReturnWithLen("/ppp/secret/unset"))
                        polegnijsb.Append(ReturnWithLen("=.id=" & CurMT.ID))
                        polegnijsb.Append(ReturnWithLen("=value-name=local-address") & vbNullChar)
                        tmpDelayedActions.Add(polegnijsb)
                    End If

                    If CurMT.remote_address.Length > 0 And LocalGW2.Length < 7 Then
                        Dim polegnijsb As New System.Text.StringBuilder
                        polegnijsb.Append(ReturnWithLen("/ppp/secret/unset"))
                        polegnijsb.Append(ReturnWithLen("=.id=" & CurMT.ID))
                        polegnijsb.Append(ReturnWithLen("=value-name=remote-address") & vbNullChar)
                        tmpDelayedActions.Add(polegnijsb)
                    End If

                    If Finded.Billing.Tarif.Name.Length > -1 Then ' to sie przyda przy tworzeniu danych '
                        ' A caller ID on the router is cleared when the tariff doesn't use caller
                        ' IDs.
                        If CurMT.CallerID.Length > 0 And Not Finded.Billing.Tarif.UseCallerID Then
                            Dim pppcidzls As New System.Text.StringBuilder
                            pppcidzls.Append(ReturnWithLen("/ppp/secret/set"))
                            pppcidzls.Append(ReturnWithLen("=.id=" & CurMT.ID))
                            pppcidzls.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                            tmpDelayedActions.Add(pppcidzls)
                        End If

                        ' Mode 0 compares the caller ID with the peer's RealIP, and mode 1 with
                        ' the MAC of the user's first IP_MAC entry. Modes 2 and 3 flag only a
                        ' presence mismatch. Any mismatch sets PPPmessed so the set sentence
                        ' rewrites caller-id, and then skips the remaining comparisons.
                        If Finded.Billing.Tarif.UseCallerID Then
                            If Finded.Billing.Tarif.CallerIDMode = 0 Then
                                If CurMT.CallerID <> activepeer3.RealIP Then
                                    PPPmessed = True
                                    PPPzmiana2 = True
                                    GoTo dalej22111
                                End If
                            ElseIf Finded.Billing.Tarif.CallerIDMode = 1 Then
                                If CurMT.CallerID <> Finded.Autorize.IP_MAC(0).MAC Then
                                    PPPmessed = True
                                    PPPzmiana2 = True
                                    GoTo dalej22111
                                End If
                            ElseIf Finded.Billing.Tarif.CallerIDMode = 2 Or Finded.Billing.Tarif.CallerIDMode = 3 Then
                                ' And binds tighter than Or here. The test is true when the peer
                                ' has no caller ID while the router's is longer than 6 characters,
                                ' or the other way round.
                                If String.IsNullOrEmpty(activepeer3.CallerID) And CurMT.CallerID.Length > 6 Or activepeer3.CallerID.Length > 6 And String.IsNullOrEmpty(CurMT.CallerID) Then
                                    PPPmessed = True
                                    PPPzmiana2 = True
                                    GoTo dalej22111
                                End If
                            End If
                        End If

                    End If
                    ' When the user was last active on a different router, this secret is
                    ' rewritten if the access flag differs from the router's disabled flag.
                    If Finded.ActiveState.LastActivityFromTikGUID > 0 And Finded.ActiveState.LastActivityFromTikGUID <> MyConnection.GUID And MyConnection.ProcessPPP And PPPAccessRespnse <> CurMT.Disabled Then
                        PPPzmiana2 = True
                    Else
                        ' On the same router, a disabled flag that matches access, or an enabled
                        ' secret under AccessWhenBlocked without access, counts as consistent. Any
                        ' other state forces a rewrite.
                        If Finded.ActiveState.LastActivityFromTikGUID > 0 And Finded.ActiveState.LastActivityFromTikGUID = MyConnection.GUID And MyConnection.ProcessPPP Then
                            If PPPAccessRespnse = Not CurMT.Disabled Then

                            ElseIf Not CurMT.Disabled And Finded.Billing.Tarif.AccessWhenBlocked And Not PPPAccessRespnse Then
                            Else
                                PPPzmiana2 = True
                                GoTo dalej22111
                            End If
                        End If

                        ' Login, password and remote IP are checked in turn. A difference in any
                        ' of them skips the finer checks below but still reaches the rewrite.
                        If RealFM_Login2 <> CurMT.Name Then
                            PPPzmiana2 = True
                        ElseIf RealFM_Pass2 <> CurMT.Pass Then
                            PPPzmiana2 = True
                        ElseIf activepeer3.RealIP <> CurMT.IP Then
                            PPPzmiana2 = True
                        Else
                            ' The local address is compared only when a gateway exists and the
                            ' user's billing allows writing it.
                            If LocalGW2.Length > 6 Then
                                If LocalGW2 <> CurMT.local_address And Not Finded.Billing.NoWriteGetway(Back_MT_Controller.Parent) Then
                                    PPPzmiana2 = True
                                    GoTo dalej22111
                                End If
                            End If

                            ' A service mismatch counts only when the configured dial-in name has
                            ' at least 3 characters.
                            If Finded.Autorize.DialInName <> CurMT.service Then
                                If Finded.Autorize.DialInName.Length >= 3 Then
                                    PPPzmiana2 = True
                                    GoTo dalej22111
                                End If
                            End If

                            ' A comment mismatch is ignored when the router's comment could not be
                            ' decoded cleanly.
                            If RealFM_Comment2 <> CurMT.Comment Then
                                If Not CurMT.CommentEncodeProblem Then
                                    PPPzmiana2 = True
                                    GoTo dalej22111
                                End If
                            End If

                            ' If profile, disabled state and everything above match, the secret is
                            ' left as it is and True is returned without queuing a set.
                            If Finded.Billing.PPPprofile <> CurMT.PPPprofile Then
                                PPPzmiana2 = True
                            ElseIf PPPAccessRespnseB <> CurMT.Disabled Then
                                PPPzmiana2 = True
                            Else
                                If Not Finded.Billing.NoWriteGetway(Back_MT_Controller.Parent) Then
                                    If String.IsNullOrEmpty(LocalGW2.Length) And CurMT.local_address.Length > 6 Then GoTo RemDO
                                End If
                                Return True
                            End If
                        End If
                    End If
dalej22111:
                    ' A profile missing from PPPprofiles is queued for creation before the set
                    ' that uses it. It is added to the list so that later users sharing it don't
                    ' queue it again.
                    If Finded.Billing.PPPprofile <> CurMT.PPPprofile Then
                        If PPPprofiles.IndexOf(Finded.Billing.PPPprofile) < 0 Then
                            If Finded.Billing.PPPprofile.Length > 0 Then
                                Dim pppprofilesetsb As New System.Text.StringBuilder
                                pppprofilesetsb.Append(ReturnWithLen("/ppp/profile/add"))
                                pppprofilesetsb.Append(ReturnWithLen("=name=" & Finded.Billing.PPPprofile) & vbNullChar)
                                PPPprofiles.Add(Finded.Billing.PPPprofile)
                                tmpDelayedActions.Add(pppprofilesetsb)
                                pppprofilesetsb = Nothing
                            End If
                        End If
                    End If

                    ' A secret with a local address longer than 6 characters but no computed
                    ' gateway skips the set and goes to the remote-address cleanup.
                    If String.IsNullOrEmpty(LocalGW2) And CurMT.local_address.Length > 6 Then
                        GoTo RemDO
                    End If

                    ' The set always rewrites password, profile and comment. The name is written
                    ' only when it changed.
                    Dim pppsetsb As New System.Text.StringBuilder
                    pppsetsb.Append(ReturnWithLen("/ppp/secret/set"))
                    pppsetsb.Append(ReturnWithLen("=.id=" & CurMT.ID))
                    If RealFM_Login2 <> CurMT.Name Then pppsetsb.Append(ReturnWithLen("=name=" & RealFM_Login2))
                    pppsetsb.Append(ReturnWithLen("=password=" & RealFM_Pass2))
                    pppsetsb.Append(ReturnWithLen("=profile=" & Finded.Billing.PPPprofile))
                    If PPPmessed Then
                        If Finded.Billing.Tarif.CallerIDMode = 0 Then pppsetsb.Append(ReturnWithLen("=caller-id=" & activepeer3.RealIP))
                        If Finded.Billing.Tarif.CallerIDMode = 1 Then pppsetsb.Append(ReturnWithLen("=caller-id=" & activepeer3.MAC))
                        If Finded.Billing.Tarif.CallerIDMode = 2 Or Finded.Billing.Tarif.CallerIDMode = 3 Then pppsetsb.Append(ReturnWithLen("=caller-id=" & activepeer3.CallerID))
                    End If
                    pppsetsb.Append(ReturnWithLen("=comment=" & RealFM_Comment2))
                    If Not Finded.Billing.NoWriteGetway(Back_MT_Controller.Parent) Then
                        If LocalGW2.Length > 0 Then pppsetsb.Append(ReturnWithLen("=local-address=" & LocalGW2))
                    End If

                    If activepeer3.RealIP.Length > 0 Then pppsetsb.Append(ReturnWithLen("=remote-address=" & activepeer3.RealIP))
                    If Finded.Autorize.DialInName.Length > 0 Then pppsetsb.Append(ReturnWithLen("=service=" & Finded.Autorize.DialInName))
                    ' With ProcessPPP on, the secret is forced disabled when the user is billed on
                    ' but was last active on another router and ActivateInAllTiks is off. With
                    ' ProcessPPP off, it is always enabled.
                    If MyConnection.ProcessPPP Then
                        If Finded.Billing.StatusON And
                    Finded.ActiveState.LastActivityFromTikGUID > 0 And
                    Finded.ActiveState.LastActivityFromTikGUID <> MyConnection.GUID And Not MyParams.ActivateInAllTiks Then
                            PPPAccessRespnseTEXTb = "yes"
                        End If
                        pppsetsb.Append(ReturnWithLen("=disabled=" & PPPAccessRespnseTEXTb) & vbNullChar)
                    Else
                        pppsetsb.Append(ReturnWithLen("=disabled=" & "no") & vbNullChar)
                    End If

                    tmpDelayedActions.Add(pppsetsb)
RemDO:
                    If String.IsNullOrEmpty(LocalGW2.Length) Then
                        If CurMT.remote_address.Length > 6 Then
                            Dim polegnijsb As New System.Text.StringBuilder
                            polegnijsb.Append(ReturnWithLen("/ppp/secret/unset"))
                            polegnijsb.Append(ReturnWithLen("=.id=" & CurMT.ID))
                            polegnijsb.Append(ReturnWithLen("=value-name=remote-address") & vbNullChar)
                            tmpDelayedActions.Add(polegnijsb)
                        End If
                    End If

                Else
                    ' A user with a GUID but no match has the secret removed only when its comment
                    ' carries one of the two marker forms, so unrelated secrets on the router are
                    ' left alone.
                    If CurMT.Comment.Contains("(EldaTor)") Or CurMT.Comment.Contains("EldaTor_") Then
RemovePPPart:
                        RemovePPP(CurMT.ID, MyConnection, tmpDelayedActions)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return True
        End Function
        ''' <summary>
        ''' A new empty list is passed to DoFWFilters and is dropped once it returns, so nothing
        ''' appended to it is used here.
        ''' </summary>
        Protected Friend Sub CREATE_DENY(ByVal MyTik As MikroTik, ByVal MyConnection As Settings.Connection)
            Try
                Dim tmpDelayedActions As New List(Of String)

                DoFWFilters(tmpDelayedActions, MyTik, MyConnection)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End Sub
    End Class
End Namespace
