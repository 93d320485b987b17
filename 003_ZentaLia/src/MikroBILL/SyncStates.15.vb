Imports System.Text

Namespace ZentaLia
Partial Class SyncStates

  ''' <summary>
  ''' Process Lan ballancing
  ''' </summary>
  Sub ProcessLanBallance(MyTik As MikroTik, AdrS As List(Of MTRI), InterfM As List(Of MTRI), MyConnection As Settings.Connection)
    Dim tmpDelayedActions As New List(Of StringBuilder)
    Try
      Dim IsRouterOSv7 As Boolean = False
      If Not IsNothing(MyTik.Ver) Then
        ' Version 7 is assumed only when Ver is known and Ver_INT is at least 700. An unknown
        ' version takes the v6 command paths.
        If Not MyTik.Ver.Ver_INT < 700 Then
          IsRouterOSv7 = True
        End If
      End If

      If MyConnection.UseOutBalance = False Then Exit Sub

      If MyConnection.ProcessMangle = False Then Exit Sub

      MyTik.TemporaryNoWriteAPIlogs = True

      SyncLock MyTik.NetworkLock
        MyTik.Send("/ip/firewall/mangle/print", True)
      End SyncLock

      MyTik.TemporaryNoWriteAPIlogs = False

      MyMangleRAW = MyTik.ReadToEnd()

      If MyTik.Connected = False Then
        WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{Environment.NewLine}{GetStackTrace()}")
        Exit Sub
      End If
      Dim myIP As Long = Core_Base.ConvertIPtoINT2(Core_Base.MyParams.Server_IP)
      Dim IFInList As Boolean = False
      IFInList = True
      ' Server IPs in 10/8, 172.16/12, 192.168/16 or 100.64/10 clear IFInList. The balance mangle
      ' rules then get dst-address=!server IP, so traffic to the billing server is not balanced.
      ' Any other server IP has the dst-address unset instead.
      If (ConvertIPtoINT2("10.0.0.0") <= myIP And myIP <= ConvertIPtoINT2("10.255.255.255")) Or
   (ConvertIPtoINT2("172.16.0.0") <= myIP And myIP <= ConvertIPtoINT2("172.31.255.255")) Or
   (ConvertIPtoINT2("192.168.0.0") <= myIP And myIP <= ConvertIPtoINT2("192.168.255.255")) Or
   (ConvertIPtoINT2("100.64.0.0") <= myIP And myIP <= ConvertIPtoINT2("100.127.255.255")) Then IFInList = False

      MyTik.TemporaryNoWriteAPIlogs = True

      Dim RouteRAW As List(Of String)
      SyncLock MyTik.NetworkLock
        MyTik.Send("/ip/route/print", True)
      End SyncLock

      MyTik.TemporaryNoWriteAPIlogs = False

      RouteRAW = MyTik.ReadToEnd()

      If MyTik.Connected = False Then
        WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{Environment.NewLine}{GetStackTrace()}")
        Exit Sub
      End If

      ' If either print returned nothing, no changes are made.
      If Not IsNothing(MyMangleRAW) And Not IsNothing(RouteRAW) Then
        Dim mangleM As List(Of MTRI) = GetMTRI(MyMangleRAW, Back_MT_Controller.Parent)
        Dim routeM As List(Of MTRI) = GetMTRI(RouteRAW, Back_MT_Controller.Parent)

        ' Holds one "MikroBILL_LanBallance_MARK_<interface>" per visible WAN. Each entry is also
        ' used as the routing table name, the route mark or table, and the comment of that
        ' uplink's default route.
        Dim CheckMark As New List(Of String)
        'Check Ballancing===========================
        For i As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
          Try
            If MyConnection.InterfaceBallance(i).IsWAN = True Then
              If MyConnection.InterfaceBallance(i).IsVisible = True Then
                Dim MikroBILL_LanBallance As String = $"MikroBILL_LanBallance_{MyConnection.InterfaceBallance(i).InterfaceName}"
                Dim MikroBILL_LanBallanceConnection As String = $"MikroBILL_LanBallanceConnection_{MyConnection.InterfaceBallance(i).InterfaceName}"
                Dim MikroBILL_LanBallance_MARK As String = $"MikroBILL_LanBallance_MARK_{MyConnection.InterfaceBallance(i).InterfaceName}"
                CheckMark.Add(MikroBILL_LanBallance_MARK)
                Dim FoundBALLANCE As Boolean = False
                Dim FoundBALLANCEC As Boolean = False
                For Each mtcurr In mangleM
                  If mtcurr.Comment.StartsWith("MikroBILL_LanBallance_") Then
                    If mtcurr.Comment = MikroBILL_LanBallance Or mtcurr.Comment = MikroBILL_LanBallanceConnection Then
                      FoundBALLANCE = True
                    Else
                      Dim tmpname As String = ""
                      ' Stripping the prefix leaves the interface name, e.g.
                      ' "MikroBILL_LanBallance_ether1" becomes "ether1". The rule is kept only if
                      ' that name is a WAN entry in the settings; otherwise its removal is queued.
                      tmpname = mtcurr.Comment.Replace("MikroBILL_LanBallance_", "")
                      For x = 0 To MyConnection.InterfaceBallance.Count - 1
                        If MyConnection.InterfaceBallance(x).InterfaceName = tmpname And MyConnection.InterfaceBallance(x).IsWAN = True Then
                          GoTo gg1
                        End If
                      Next
                      Dim DSBR As New StringBuilder
                      DSBR.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                      ' The trailing vbNullChar ends the queued sentence, like the empty closing
                      ' word of the RouterOS API.
                      DSBR.Append(ReturnWithLen($"=numbers={mtcurr.ID}") + vbNullChar)
                      tmpDelayedActions.Add(DSBR)

                    End If

gg1:                If IFInList = False Then
                      If Not mtcurr.dst_address = "!" + Core_Base.MyParams.Server_IP And Core_Base.MyParams.Server_IP.Length > 6 And Core_Base.MyParams.Server_IP.Length < 16 Then
                        Dim DSBR As New StringBuilder
                        DSBR.Append(ReturnWithLen("/ip/firewall/mangle/set"))
                        DSBR.Append(ReturnWithLen($"=numbers={mtcurr.ID}"))
                        DSBR.Append(ReturnWithLen("=dst-address=!" + Core_Base.MyParams.Server_IP) + vbNullChar)
                        tmpDelayedActions.Add(DSBR)
                      End If
                    Else    '...set it to everything
                      If mtcurr.dst_address.Length > 0 Then
                        Dim DSBR As New StringBuilder
                        DSBR.Append(ReturnWithLen("/ip/firewall/mangle/unset"))
                        DSBR.Append(ReturnWithLen($"=.id={mtcurr.ID}"))
                        DSBR.Append(ReturnWithLen("=value-name=dst-address") + vbNullChar)
                        tmpDelayedActions.Add(DSBR)
                      End If
                    End If

                  ElseIf mtcurr.Comment.StartsWith("MikroBILL_LanBallanceConnection_") Then
                    If mtcurr.Comment = MikroBILL_LanBallanceConnection Then
                      FoundBALLANCEC = True
                    Else
                      Dim tmpname As String = ""
                      tmpname = mtcurr.Comment.Replace("MikroBILL_LanBallanceConnection_", "")
                      For x = 0 To MyConnection.InterfaceBallance.Count - 1
                        If MyConnection.InterfaceBallance(x).InterfaceName = tmpname And MyConnection.InterfaceBallance(x).IsWAN = True Then
                          GoTo gg2
                        End If
                      Next
                      Dim DSBR As New StringBuilder
                      DSBR.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
                      DSBR.Append(ReturnWithLen($"=numbers={mtcurr.ID}") + vbNullChar)
                      tmpDelayedActions.Add(DSBR)
                    End If
gg2:

                  End If
                Next
              End If
            End If
          Catch ex As Exception
            ErrorToLog(ex)
          End Try
        Next

        If MyConnection.ProcessRoutes = True Then
          SyncLock MyTik.NetworkLock
            If IsRouterOSv7 Then
              MyTik.Send("/routing/rule/print", True)
            Else
              MyTik.Send("/ip/route/rule/print", True)
            End If
          End SyncLock

          Dim RuleRAW As List(Of String) = MyTik.ReadToEnd()
          Dim RuleM As List(Of MTRI) = GetMTRI(RuleRAW, Nothing)

          For i2 As Integer = 0 To CheckMark.Count - 1
            Try
              Dim MarkName As String = CheckMark(i2).Replace("MikroBILL_LanBallance_MARK_", "")
              Dim WhatAddress As String = GetInterfaceAddress(MarkName, AdrS)
              ' An empty result means no enabled address on the interface, and then no route rule
              ' is written.
              If WhatAddress.Length > 6 Then
                For Each rulem2 In RuleM
                  If rulem2.Comment = "MikroBILL_RouteRule_" + MarkName Then
                    ' Rule commands are sent at once, not queued. Either way the GoTo skips the
                    ' add below, so each interface keeps one rule.
                    If rulem2.src_address = WhatAddress And rulem2.Table = CheckMark(i2) Then
                    Else
                      SyncLock MyTik.NetworkLock
                        If IsRouterOSv7 Then
                          MyTik.Send("/routing/rule/set", False)
                          MyTik.Send("=.id=" + rulem2.ID, False)
                          MyTik.Send("=comment=" + "MikroBILL_RouteRule_" + MarkName, False)
                          MyTik.Send("=src-address=" + WhatAddress, False)
                          MyTik.Send("=action=" + "lookup", False)
                          MyTik.Send("=table=" + CheckMark(i2), True)
                          MyTik.ReadToEnd()
                        Else
                          MyTik.Send("/ip/route/rule/set", False)
                          MyTik.Send("=.id=" + rulem2.ID, False)
                          MyTik.Send("=comment=" + "MikroBILL_RouteRule_" + MarkName, False)
                          MyTik.Send("=src-address=" + WhatAddress, False)
                          MyTik.Send("=table=" + CheckMark(i2), True)
                          MyTik.ReadToEnd()
                        End If
                      End SyncLock
                    End If
                    GoTo gg3
                  End If
                Next

                SyncLock MyTik.NetworkLock
                  If IsRouterOSv7 Then
                    MyTik.Send("/routing/rule/add", False)
                    MyTik.Send("=comment=" + "MikroBILL_RouteRule_" + MarkName, False)
                    MyTik.Send("=src-address=" + WhatAddress, False)
                    MyTik.Send("=table=" + CheckMark(i2), True)
                    Dim restrule As List(Of String) = MyTik.ReadToEnd()
                    Dim wss As String = ""
                  Else
                    MyTik.Send("/ip/route/rule/add", False)
                    MyTik.Send("=comment=" + "MikroBILL_RouteRule_" + MarkName, False)
                    MyTik.Send("=src-address=" + WhatAddress, False)
                    MyTik.Send("=table=" + CheckMark(i2), True)
                    MyTik.ReadToEnd()
                  End If
                End SyncLock

              End If
gg3:
            Catch ex As Exception
              ErrorToLog(ex)
            End Try
          Next

          For Each rm3 In RuleM
            For i3 As Integer = 0 To CheckMark.Count - 1
              Dim spl() As String = CheckMark(i3).Split("_"c)
              Dim InterfaceN As String = spl.Last
              If rm3.Comment = "MikroBILL_RouteRule_" + InterfaceN Then
                GoTo gg5
              End If
            Next
            ' Any route rule with a "MikroBILL_" comment that matches no current mark is removed
            ' immediately.
            If rm3.Comment.StartsWith("MikroBILL_") Then
              SyncLock MyTik.NetworkLock
                If IsRouterOSv7 Then
                  MyTik.Send("/routing/rule/remove", False)
                  MyTik.Send("=.id=" + rm3.ID, True)
                  MyTik.ReadToEnd()
                Else
                  MyTik.Send("/ip/route/rule/remove", False)
                  MyTik.Send("=.id=" + rm3.ID, True)
                  MyTik.ReadToEnd()
                End If
              End SyncLock

            End If
gg5:
          Next

          'Reroute
          For i4 As Integer = 0 To CheckMark.Count - 1
            Try
              Dim GateWayN As String = GetRouteGateway(CheckMark, InterfM, AdrS, routeM, i4, MyConnection, MyTik)

              Dim PushID As String = ""
              Dim RouteFound As Boolean = False
              For Each RouteM2 In routeM
                If RouteM2.Comment.StartsWith("MikroBILL_LanBallance_") Then
                  If CheckMark(i4) = RouteM2.Comment Then
                    RouteM2.Gateway = Split(RouteM2.Gateway, " reachable")(0)
                    RouteM2.Gateway = Split(RouteM2.Gateway, " unreachable")(0)
                    RouteM2.Gateway = Split(RouteM2.Gateway, " inactive")(0)
                    ' An unchanged gateway skips the send. A different one makes the first
                    ' matching route be set in place instead of adding a second default route.
                    If RouteM2.Gateway = GateWayN Then
                      GoTo gg4
                    Else
                      RouteFound = True
                      PushID = RouteM2.ID
                      Exit For
                    End If
                  Else
                    Dim LastUnPatern As Integer = InStrRev(CheckMark(i4), "_")
                    Dim LastPatern As String = ""
                    If LastUnPatern - 2 > 0 Then LastPatern = Mid(CheckMark(i4), LastUnPatern + 1)

                    ' Balance routes whose comment is no longer a current mark are queued for
                    ' removal.
                    If CheckMark.IndexOf(RouteM2.Comment) = -1 Then
                      Dim DSBR As New StringBuilder
                      DSBR.Append(ReturnWithLen("/ip/route/remove"))
                      DSBR.Append(ReturnWithLen($"=numbers={RouteM2.ID}") + vbNullChar)
                      tmpDelayedActions.Add(DSBR)
                    End If

                  End If
                End If
              Next

              Dim RouteTemp As New List(Of String)
              RouteTemp.Add("/ip/route/" + If(RouteFound = True, "set", "add"))
              If RouteFound = True Then RouteTemp.Add("=.id=" + PushID)
              RouteTemp.Add("=distance=1")
              RouteTemp.Add("=dst-address=0.0.0.0/0")
              RouteTemp.Add("=gateway=" + GateWayN)
              Dim tmp As String = "=routing-mark="
              ' RouterOS v7 selects the table with routing-table, while v6 uses routing-mark.
              If IsRouterOSv7 Then tmp = "=routing-table="
              RouteTemp.Add(tmp + CheckMark(i4))
              RouteTemp.Add($"=comment={CheckMark(i4)}")
              MyTik.Send3(RouteTemp)

              Dim Routain As List(Of String) = MyTik.ReadToEnd()
              If MyTik.Connected = False Then
                WriteToLog($"[dbg] Connection lost to '{MyTik.ConnectID}'.{Environment.NewLine}{GetStackTrace()}")
                Exit Sub
              End If

            Catch ex As Exception
              ErrorToLog(ex)
            End Try
gg4:
          Next
        End If


        For Each mtcurr In mangleM
          If mtcurr.Comment.StartsWith("MikroBILL_LanBallance_") Then
            Dim RouteAddName As String = ""

            ' Maps a mangle comment to its mark name, e.g. "MikroBILL_LanBallance_ether1" to
            ' "MikroBILL_LanBallance_MARK_ether1". A rule whose mark is not in CheckMark has its
            ' removal queued.
            RouteAddName = mtcurr.Comment.Replace("MikroBILL_LanBallance_", "MikroBILL_LanBallance_MARK_")

            If CheckMark.IndexOf(RouteAddName) = -1 Then
              Dim DSBR As New StringBuilder
              DSBR.Append(ReturnWithLen("/ip/firewall/mangle/remove"))
              DSBR.Append(ReturnWithLen($"=numbers={mtcurr.ID}") + vbNullChar)
              tmpDelayedActions.Add(DSBR)
            End If

            If NEW_BALLANCE_MODE = True Then
              If Not mtcurr.src_address_list.Length = 0 Then
                Dim DSBR As New StringBuilder
                DSBR.Append(ReturnWithLen("/ip/firewall/mangle/unset"))
                DSBR.Append(ReturnWithLen($"=.id={mtcurr.ID}"))
                DSBR.Append(ReturnWithLen("=value-name=src-address-list") + vbNullChar)
                tmpDelayedActions.Add(DSBR)
              End If
            End If
          End If
        Next

      End If
    Catch ex As Exception
      ErrorToLog(ex)
    End Try

    ' This runs after the Try, so queued removals and mangle changes still go out after a logged
    ' exception. The Exit Sub paths above skip it, and everything queued so far is dropped.
    ProcessDelayed(tmpDelayedActions)

  End Sub


  ''' <summary>
  ''' Returns the first enabled address on the interface. Returns "" when there is none or on error.
  ''' </summary>
  Public Function GetInterfaceAddress(InterfaceName As String, AdrS As List(Of MTRI)) As String
    Try
      For Each adr In AdrS
        If adr.InterfaceName = InterfaceName Then
          If Not adr.Disabled Then
            Return adr.address
          End If
        End If
      Next
    Catch ex As Exception
      ErrorToLog(ex)
    End Try
    Return ""
  End Function

  ''' <summary>
  ''' Entries are scanned from the end, so the last matching settings, interface, address or route
  ''' entry wins. When nothing more specific applies, the result is the interface name itself.
  ''' </summary>
  Public Function GetRouteGateway(CheckMark As List(Of String), InterfM As List(Of MTRI), AdrS As List(Of MTRI), RouteM As List(Of MTRI), i As Integer, MyConnection As Settings.Connection, MyTik As MikroTik) As String
    Dim GateWayN As String = ""
    Try
      Dim MarkName As String = CheckMark(i)
      MarkName = MarkName.Replace("MikroBILL_LanBallance_MARK_", "")
      For inf1 As Integer = MyConnection.InterfaceBallance.Count - 1 To 0 Step -1
        If MyConnection.InterfaceBallance(inf1).InterfaceName = MarkName Then
          ' Option 1 routes by interface name. Option 2 uses the configured IP, with
          ' "%<interface>" added when MajorVer is at least 6 and MinorVer is above 30.
          If MyConnection.InterfaceBallance(inf1).GatewayOption = 1 Then
            Return MarkName
          ElseIf MyConnection.InterfaceBallance(inf1).GatewayOption = 2 Then
            If MyConnection.InterfaceBallance(inf1).GatewayIP.Length > 6 Then
              If Not IsNothing(MyTik.Ver) Then
                If MyTik.Ver.MajorVer >= 6 And MyTik.Ver.MinorVer > 30 Then
                  Return MyConnection.InterfaceBallance(inf1).GatewayIP & "%" & MarkName
                End If
              End If
              Return MyConnection.InterfaceBallance(inf1).GatewayIP
            Else
              ' A configured IP shorter than 7 characters falls through to automatic detection.
              Exit For
            End If
          End If
        End If
      Next

      GateWayN = MarkName

      For infm1 As Integer = InterfM.Count - 1 To 0 Step -1
        If InterfM(infm1).Name = MarkName Then
          ' Tunnel and PPP-type interfaces use the interface name as gateway.
          If InterfM(infm1).Type.Contains("async") Or
              InterfM(infm1).Type.Contains("l2tp") Or
              InterfM(infm1).Type.Contains("ovpn") Or
              InterfM(infm1).Type.Contains("pppoe") Or
              InterfM(infm1).Type.Contains("pptp") Or
              InterfM(infm1).Type.Contains("sstp") Then
            Return GateWayN
          End If
        End If
      Next

      For adr1 As Integer = AdrS.Count - 1 To 0 Step -1

        If AdrS(adr1).InterfaceName = MarkName Then

          If AdrS(adr1).address.Contains("/") Then
            ' A /32 address has no neighbour to derive, so its network address becomes the
            ' gateway. Addresses without "/" leave the interface name.
            If Not AdrS(adr1).address.Contains("/32") Then
              Dim ip_oct() = AdrS(adr1).Network.Split("."c)
              ' A network that is not four dotted parts with a numeric last part keeps the
              ' interface name.
              If Not ip_oct.Length = 4 Then Exit For
              If Not IsNumeric(ip_oct(3)) Then Exit For

              For r1 As Integer = RouteM.Count - 1 To 0 Step -1
                ' An existing route through this interface supplies the gateway before the
                ' network+1 guess is used.
                If RouteM(r1).GatewayInterface = MarkName Then
                  If RouteM(r1).Gateway.Length > 0 Then
                    GateWayN = RouteM(r1).Gateway
                    Return GateWayN
                  End If
                End If
              Next

              If IsNothing(MyTik.Ver) Then
              Else
                If MyTik.Ver.MajorVer >= 6 And MyTik.Ver.MinorVer > 30 Then
                  GateWayN = ip_oct(0) & "." & ip_oct(1) & "." & ip_oct(2) & "." & CInt(ip_oct(3)) + 1 & "%" & MarkName
                  Exit For
                End If
              End If
              GateWayN = ip_oct(0) & "." & ip_oct(1) & "." & ip_oct(2) & "." & CInt(ip_oct(3)) + 1
              Exit For
            Else
              GateWayN = AdrS(adr1).Network
            End If
          End If
        End If
      Next
    Catch ex As Exception
      ErrorToLog(ex)
    End Try

    Return GateWayN
  End Function

  Public Sub RemovePPP(Name As String, MyConnection As Settings.Connection, ByRef tmpDelayedActions As List(Of StringBuilder))
    Try
      ' Nothing is queued unless ProcessPPP2 is on. A null or empty name is also ignored.
      If Not MyConnection.ProcessPPP2 Then Exit Sub
      If Not IsNothing(Name) Then
        If Name.Length > 0 Then
          Dim DSBR As New StringBuilder
          DSBR.Append(ReturnWithLen("/ppp/secret/remove"))
          ' The name is sent as the .id of the secret.
          DSBR.Append(ReturnWithLen("=.id=" + Name) + vbNullChar)
          tmpDelayedActions.Add(DSBR)
        End If
      End If

    Catch ex As Exception
      ErrorToLog(ex)
    End Try
  End Sub
End Class
End Namespace
