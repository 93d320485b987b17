' Keeps one network identity entry of a user (static IP or CIDR range, PPP address and MAC)
' consistent with the MikroTik routers, the DHCP pools and the `users_ip` history table. The IP,
' PPP_IP and MAC setters normalise the text, detect a real change and take the same address away
' from other users. They then queue router work instead of sending it: either RouterOS API
' sentences in `MT_Obj.DelayedActions`, or `DelayedAction2` objects through `AddToActionStack`.
' `Parent` supplies billing and login state, and `MyParams` supplies the router list and global
' switches. Most side effects run only once `MyParams.Initialized` is set, and change handlers run
' after the new values are stored.
Imports System.Text

Namespace ZentaLia
Partial Class Settings

    Partial Class IP_MAC_Info

        Friend Property IP_HALF As String
        Friend Property IP_HALF2 As String
        Friend Property IsWhiteIP As Boolean

        ''' <summary>
        ''' Does two independent jobs. It optionally appends a history row for NewIP_INT, and it
        ''' optionally records the pool pairing in `Billing.IPandPool`. The pairing uses the IP of
        ''' the parent's first IP_MAC entry, not NewIP_INT.
        ''' </summary>
        Friend Sub SaveChangeIP(ByVal NewIP_INT As Int32, ByVal SaveIPandPool As Boolean, ByVal PoolGUID As Int64)
            Try
                If MyParams.SavePPP_IPs Then
                    ' This inner Try swallows any failure to queue the history row, so the pool
                    ' bookkeeping below still runs.
                    Try
                        If Parent.Autorize.ShortGUID > -1 Then
                            If NewIP_INT <> 0 Then
                                ' The row holds the short user GUID, the current Unix time, the
                                ' integer IP and the pool GUID, in that order. It is queued
                                ' through AddToSQLStack, and nothing is written when the IP is 0.
                                AddToSQLStack(String.Format("INSERT INTO `users_ip` VALUES ({0},{1},{2},{3});", _
                                                            Parent.Autorize.ShortGUID, _
                                                            DateToUNIXtime(Now), _
                                                            NewIP_INT, _
                                                            PoolGUID), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If SaveIPandPool Then
                    With Parent
                        ' A PoolGUID of 0 means no pool was given. The tariff pool is taken (the
                        ' second one for dial-in users), and a non-zero group pool overrides it
                        ' unless the group is NullGroup. For example, tariff pool 5 with group
                        ' pool 9 gives 9; with group pool 0 it gives 5.
                        If PoolGUID = 0 Then
                            PoolGUID = If(.Autorize.DialIn, .Billing.Tarif.LinkedPoolGUID2, .Billing.Tarif.LinkedPoolGUID)
                            If Not .Billing.Group.GUID = NullGroup.GUID Then
                                Dim _PoolGUID As Int64 = If(.Autorize.DialIn, .Billing.Group.LinkedPoolGUID2, .Billing.Group.LinkedPoolGUID)
                                If _PoolGUID <> 0 Then PoolGUID = _PoolGUID
                            End If
                        End If
                        Dim NewPoolIndex As DHCP = Nothing
                        ' A positive pool GUID restricts the lookup to that pool through
                        ' FindPoolIndex2, otherwise the pool is searched by address alone. When no
                        ' pool matches, nothing is recorded.
                        If PoolGUID > 0 Then
                            NewPoolIndex = FindPoolIndex2(.Autorize.IP_MAC(0).IP_INT, PoolGUID)
                        Else
                            NewPoolIndex = FindPoolIndex(.Autorize.IP_MAC(0).IP_INT)
                        End If

                        If Not IsNothing(NewPoolIndex) Then
                            ' The found pool's own GUID replaces the requested one, so the record
                            ' is keyed by the pool that really holds the address.
                            PoolGUID = NewPoolIndex.PoolGUID
                            ' An entry for the same pool that is owned by this IP object is
                            ' updated in place and the method returns. A new entry is added only
                            ' when no such entry exists, which keeps duplicates out.
                            For p As Int32 = .Billing.IPandPool.Count - 1 To 0 Step -1
                                Dim IPandPoolItem As User.BillingInfo.IPandPoolInfo = .Billing.IPandPool(p)
                                If IPandPoolItem.PoolGUID = PoolGUID And Me.GUID = IPandPoolItem.ParentIPobj Then
                                    IPandPoolItem.IP_INT = .Autorize.IP_MAC(0).IP_INT
                                    Exit Sub
                                End If
                            Next
                            Dim newIP As New User.BillingInfo.IPandPoolInfo(.Autorize.IP_MAC(0).IP_INT, PoolGUID, Me.GUID)
                            If Not IsNothing(newIP) Then .Billing.IPandPool.Add(newIP)
                        End If
                    End With
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Does nothing before `MyParams.Initialized`, without a Parent, or when the integer PPP
        ''' address has not changed. Otherwise it re-checks dropped LANs for every IP entry of the
        ''' user on each router linked to the user, logs history, and refreshes address lists last.
        ''' </summary>
        Sub ProcessChangePPP_IP(ByVal NewPPP_IP_INT As Int32, ByVal PrevPPP_IP_INT As Int32, ByVal CurIP_INT As Int32, ByVal PrevIP As String, ByVal PoolGUID As Int64)
            If MyParams.Initialized Then
                If IsNothing(Parent) Then Exit Sub
                If NewPPP_IP_INT = PrevPPP_IP_INT Then Exit Sub
                For t As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects.Item(t)
                    Dim Conn As Connection = MT_Obj.MyConnection
                    If Not IsNothing(Conn) Then
                        If Parent.Billing.LinkedToTik3(Conn, False) Then
                            For I2 As Int32 = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim MyIp As IP_MAC_Info = Parent.Autorize.IP_MAC(I2)
                                CheckDropLans(MyIp, MT_Obj)
                            Next
                        End If
                    End If
                Next

                ' This is the same history row as in SaveChangeIP, but for the new PPP address.
                ' Any queueing failure is swallowed so that the address-list refresh below still
                ' happens.
                If MyParams.SavePPP_IPs Then
                    Try
                        If NewPPP_IP_INT <> 0 Then
                            AddToSQLStack(String.Format("INSERT INTO `users_ip` VALUES ({0},{1},{2},{3});", _
                                                        Parent.Autorize.ShortGUID, _
                                                        DateToUNIXtime(Now), _
                                                        NewPPP_IP_INT, _
                                                        PoolGUID), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                        End If
                    Catch ex As Exception
                    End Try
                End If

                RefreshAddressLists(True, False, True, False)

            End If
        End Sub

        ''' <summary>
        ''' Stores this entry's connection state.
        ''' </summary>
        Friend Property Connected As Boolean
            Get
                Return _Connected
            End Get
            Set(ByVal value As Boolean)
                ' A true-to-false transition clears PPP_IP before the flag is stored. Through the
                ' PPP_IP setter this can run the PPP change handling for the lost address.
                If Not value And _Connected Then PPP_IP = ""
                _Connected = value
            End Set
        End Property

        Friend Property PPP_IP As String
            Get
                Return _PPP_IP
            End Get
            Set(ByVal value As String)
                ' The old values are captured before `_PPP_IP` is overwritten. `IP` reads through
                ' its getter, which may itself return the PPP address, so reading it first yields
                ' the effective address from before the change.
                Dim PrevPPP_IP As String = _PPP_IP
                Dim PrevPPP_IP_INT As Int32 = PPP_IP_INT
                Dim CurIP As String = IP
                _PPP_IP = value
                Dim NewPPP_IP_INT As Int32 = 0
                Try
                    ' A value that ConvertIPtoINT rejects leaves the integer at 0.
                    NewPPP_IP_INT = ConvertIPtoINT(value)
                Catch ex As Exception
                End Try
                PPP_IP_INT = NewPPP_IP_INT
                ' Change handling fires only when the integer changes and the new text differs
                ' from the earlier effective IP. For example, a PPP address equal to the static IP
                ' triggers nothing.
                If Not PrevPPP_IP_INT = PPP_IP_INT And CurIP <> value Then ProcessChangePPP_IP(PPP_IP_INT, PrevPPP_IP_INT, IP_INT, PrevPPP_IP, 0)
            End Set
        End Property

        Friend Property IP As String
            Get
                Dim Result As String = ""
                If _IP.Length > 0 Then
                    If Parent.Billing.Connected And Parent.Autorize.DialIn Then
                        If _PPP_IP.Length > 0 Then
                            Result = PPP_IP
                        Else
                            Result = _IP
                        End If
                    Else
                        Result = _IP
                    End If
                Else
                    If Parent.Billing.Connected And Parent.Autorize.DialIn Then Result = PPP_IP
                End If
                Return Result
            End Get
            Set(ByVal value As String)
                Try
                    ' The previous text and integer are kept for ProcessChangeIP at the end of the
                    ' setter.
                    Dim PrevIP As String = _IP
                    Dim PrevIP_INT As Int32 = _IP_INT
                    ' Nothing skips all parsing but still reaches the change notification below.
                    ' Assigning the current text leaves immediately, with no notification.
                    If Not IsNothing(value) Then
                        If _IP = value Then Exit Property
                        Try
                            ' When the address is cleared, the remote-address is unset on every
                            ' linked router where the user has a PPP secret. In caller-ID mode 0
                            ' the caller-id is unset too. Each word goes through ReturnWithLen,
                            ' and the trailing vbNullChar ends the RouterOS API sentence.
                            If value.Length = 0 Then
                                IP_HALF = ""
                                IP_HALF2 = ""
                                IP_HALF_LONG = 0
                                Dim PoolIndex As Int32 = FindPoolIndex(value)
                                If PoolIndex > -1 Then DHCP_POOL(PoolIndex).Status = False
                                For t As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(t)
                                    Dim Conn As Connection = MT_Obj.MyConnection
                                    If Not IsNothing(Conn) Then
                                        If Parent.Billing.LinkedToTik3(Conn, False) Then
                                            Dim SecretID As String = GetPPPUsersID(Conn.GUID)
                                            If SecretID.Length > 0 Then
                                                Dim Cmd As New StringBuilder
                                                Cmd.Append(ReturnWithLen("/ppp/secret/unset"))
                                                Cmd.Append(ReturnWithLen("=.id=" & SecretID))
                                                Cmd.Append(ReturnWithLen("=value-name=remote-address") & vbNullChar)
                                                MT_Obj.DelayedActions.Add(Cmd)
                                                If Parent.Billing.Tarif.UseCallerID Then
                                                    If Parent.Billing.Tarif.CallerIDMode = 0 Then
                                                        Cmd = New StringBuilder
                                                        Cmd.Append(ReturnWithLen("/ppp/secret/unset"))
                                                        Cmd.Append(ReturnWithLen("=.id=" & SecretID))
                                                        Cmd.Append(ReturnWithLen("=value-name=caller-id") & vbNullChar)
                                                        MT_Obj.DelayedActions.Add(Cmd)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            ' Raised on every real change, before the new text is parsed.
                            UpdateFirstFree = True
                        Catch ex As Exception
                            ' Failures in the router clean-up are logged, and parsing still
                            ' continues.
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        ' Removes every character not found in IPGoods. Scanning from the end
                        ' keeps `Remove` from shifting characters that are still unchecked.
                        For ch As Int32 = value.Length - 1 To 0 Step -1
                            If IPGoods.IndexOf(value(ch)) < 0 Then value = value.Remove(ch, 1)
                        Next
                        ' The range lists and numeric fields are reset before parsing. On any
                        ' early exit below, `_IP` keeps its previous text while IP_INT, IP_LONG,
                        ' Octets and the lists stay reset.
                        AdditionalIPs.Clear()
                        AdditionalIPs2.Clear()
                        If Not IsNothing(AdditionalIPs3) Then AdditionalIPs3.Clear()
                        IP_INT = 0
                        IP_LONG = 0
                        Octets = New Byte(3) {}
                        ' The slash count picks the form: two or more slashes are rejected,
                        ' exactly one means a CIDR range, and none means a single address.
                        Dim Parts() As String = value.Split("/"c)
                        If Parts.Length > 2 Then Exit Property
                        Dim Octs() As String = value.Split("."c)
                        If Parts.Length = 2 Then
                            If Octs.Length < 4 Then Exit Property
                            Parts = Octs(3).Split("/"c)
                            If Not Parts.Length = 2 Then Exit Property
                            Octs(3) = Parts(0)
                            If Not IsNumeric(Parts(1)) Then Exit Property
                            If CDbl(Parts(1)) < 0 Or CDbl(Parts(1)) > 32 Then Exit Property
                            IP_HALF = ""
                            IP_HALF2 = ""
                            IP_HALF_LONG = 0
                            ' Each address that GetIpList expands is kept in three parallel lists:
                            ' as a ConvertIPtoINT2 value, as text, and as a ConvertIPtoINT value.
                            ' IP_INT stays 0, so range entries count as valid only through
                            ' AdditionalIPs.
                            For Each RangeIP As String In GetIpList(value, "", False)
                                AdditionalIPs.Add(ConvertIPtoINT2(RangeIP))
                                AdditionalIPs2.Add(RangeIP)
                                AdditionalIPs3.Add(ConvertIPtoINT(RangeIP))
                            Next
                            _IP = value
                        ElseIf Parts.Length = 1 Then
                            ' Only a four-part address sets the /24 halves.
                            If Octs.Length = 4 Then
                                IP_HALF = Octs(0).ToString & "." & Octs(1).ToString & "." & Octs(2).ToString & ".0"
                                IP_HALF_LONG = ConvertIPtoINT2(IP_HALF)
                                IP_HALF2 = IP_HALF
                                IP_HALF &= "/24"
                            End If
                            Dim NewIP_INT As Int32 = ConvertIPtoINT(value)
                            Dim PoolGUID As Int64
                            ' Conflict checks run only once initialised and only for an address
                            ' that parses to a non-zero value.
                            If MyParams.Initialized And NewIP_INT <> 0 Then
                                Dim FoundUsers As List(Of User) = FindUsersFromIP5(NewIP_INT, 0, Nothing, True)
                                ' Collects the GUIDs of the routers that serve the current user.
                                ' Another user loses the address only on a router shared with this
                                ' user.
                                Dim MyTiks As New List(Of Int64)
                                For t As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(t)
                                    Dim Conn As Connection = MT_Obj.MyConnection
                                    If Not IsNothing(Conn) Then
                                        If Parent.Billing.LinkedToTik3(Conn, False) Then MyTiks.Add(Conn.GUID)
                                    End If
                                Next
                                For t As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(t)
                                    Dim Conn As Connection = MT_Obj.MyConnection
                                    If Not IsNothing(Conn) Then
                                        For Each U As User In FoundUsers
                                            ' A user on an archived tariff always loses a matching
                                            ' address. An active user linked to the router loses
                                            ' it only when it is a different user and the router
                                            ' also serves this user, and that case is logged with
                                            ' message 155. Assigning "" re-enters this setter on
                                            ' the other entry, including its router clean-up.
                                            If U.Billing.LinkedToTik3(Conn, False) Or U.Billing.Tarif.Archive Then
                                                If Not U.Billing.Tarif.Archive Then
                                                    If Not Parent.Autorize.ShortGUID = U.Autorize.ShortGUID Then
                                                        If MyTiks.IndexOf(Conn.GUID) > -1 Then
                                                            WriteToLog(String.Format(Core_Base.Strings(155), value, Parent.Autorize.Client, U.Autorize.Client), False)
                                                            Dim FoundIP As IP_MAC_Info = Nothing
                                                            FoundIP = FindIPIndex(U, NewIP_INT, False, "", -1, Nothing, False)
                                                            If Not IsNothing(FoundIP) Then FoundIP.IP = ""
                                                        End If
                                                    End If
                                                Else
                                                    Dim FoundIP As IP_MAC_Info = Nothing
                                                    FoundIP = FindIPIndex(U, NewIP_INT, False, "", -1, Nothing, False)
                                                    If Not IsNothing(FoundIP) Then FoundIP.IP = ""
                                                End If
                                            End If
                                        Next
                                        ' An address equal to one of the router's own server IPs
                                        ' is refused after logging. Other users may already have
                                        ' been cleared by this point, and `_IP` keeps its old
                                        ' text.
                                        If Parent.Billing.LinkedToTik3(Conn, False) Then
                                            For Each ServerIP As String In MT_Obj.ServerIPList
                                                If ServerIP = value Then
                                                    WriteToLog(String.Format("The IP address '{0}' belongs to MikroTik '{1}' and can not be assigned to the client '{2}'", value, Conn.IP & ":" & CStr(Conn.Port), Parent.Autorize.Client), False)
                                                    Exit Property
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            End If
                            ' The old address is released before `_IP` is overwritten, because
                            ' SetPool reads the old text. The new address is then claimed in the
                            ' same pool.
                            PoolGUID = FindDHCPPoolGUIDFromClient(Parent)
                            SetPool(_IP, False, PoolGUID)
                            SetPool(value, True, PoolGUID)
                            _IP = value
                            IP_INT = NewIP_INT
                            IP_LONG = ConvertIPtoINT2(value)
                        Else
                            Exit Property
                        End If
                        ' Octets are filled from the dotted parts for both forms; for a range,
                        ' Octs(3) already holds the text before the slash. A part that is not a
                        ' byte stops here, before the notification.
                        If Octs.Length > 3 Then
                            For o As Int32 = 0 To 3
                                If Not Byte.TryParse(Octs(o), Octets(o)) Then Exit Property
                            Next
                        End If
                    End If
                    ' Unless the parent suppresses events, ProcessChangeIP gets the previous
                    ' values captured at the top. A NetIdent trigger is queued in either case.
                    If MyParams.Initialized Then
                        If Not Parent.NoEvents Then ProcessChangeIP(IP_INT, PrevIP_INT, PrevIP, 0)
                        If Not IsNothing(Parent) Then MyParams.TriggerActions.Add(New TriggerActionInfo(Parent, TriggerAction.NetIdent))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            End Set
        End Property

        Friend ReadOnly Property IsCorrectIP As Boolean
            Get
                ' True for a non-zero single address or a non-empty range. IP_INT falls back to
                ' the PPP address when no static text is set, so a live PPP address also counts.
                Return IP_INT <> 0 Or If(Not IsNothing(AdditionalIPs), AdditionalIPs.Count > 0, False)
            End Get
        End Property

        Friend ReadOnly Property IsRangeIP As Boolean
            Get
                ' A range is recognised only by a non-empty AdditionalIPs list.
                Return If(Not IsNothing(AdditionalIPs), AdditionalIPs.Count > 0, False)
            End Get
        End Property

        Friend ReadOnly Property IsCorrectMAC As Boolean
            Get
                ' True only when the last accepted MAC parsed to a non-zero hex value.
                Return MAC_INT <> 0
            End Get
        End Property

        Friend Property MAC As String
            Get
                Return _MAC
            End Get
            Set(ByVal value As String)
                Try
                    If Not IsNothing(value) Then
                        ' Trailing LF and then CR are removed first, so "\r\n" endings go away
                        ' before the general Trim.
                        value = value.TrimEnd(ControlChars.Lf).TrimEnd(ControlChars.Cr).Trim()
                        Try
                            ' When a set MAC is cleared, caller-id is unset on each linked router
                            ' with a PPP secret, but only in caller-ID mode 1. Mode 0 is handled
                            ' by the IP setter instead.
                            If _MAC.Length > 0 Then
                                If value.Length = 0 Then
                                    For t As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                        Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(t)
                                        Dim Conn As Connection = MT_Obj.MyConnection
                                        If Not IsNothing(Conn) Then
                                            If Parent.Billing.LinkedToTik3(Conn, False) Then
                                                Dim SecretID As String = GetPPPUsersID(Conn.GUID)
                                                If SecretID.Length > 0 Then
                                                    If Parent.Billing.Tarif.UseCallerID Then
                                                        If Parent.Billing.Tarif.CallerIDMode = 1 Then
                                                            Dim Cmd As New StringBuilder
                                                            Cmd.Append(ReturnWithLen("/ppp/secret/unset"))
                                                            Cmd.Append(ReturnWithLen("=.id=" & SecretID))
                                                            Cmd.Append(ReturnWithLen("=value-name=caller-id") & vbNullChar)
                                                            MT_Obj.DelayedActions.Add(Cmd)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                        ' Text shorter than API_Engine_Version characters skips parsing and is
                        ' stored as it is, with MAC_INT set to 0.
                        If Not value.Length < API_Engine_Version Then
                            value = value.Replace(":", "")
                            Dim NewMAC_INT As Int64 = 0
                            ' Colons are removed and the rest is parsed as hex, and a failed parse
                            ' gives 0. For example, "AA:BB:CC:DD:EE:FF" becomes 187723572702975.
                            Int64.TryParse(value, Globalization.NumberStyles.HexNumber, Nothing, NewMAC_INT)
                            ' When the numeric value is unchanged the setter does nothing more, so
                            ' a differently formatted text of the same MAC does not replace
                            ' `_MAC`.
                            If Not NewMAC_INT = MAC_INT Then
                                If MyParams.Initialized And NewMAC_INT <> 0 Then
                                    Dim Actions As New List(Of Object)
                                    For t As Int32 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                        Dim MT_Obj As MikroTikObjects = MyParams.MTikObjects(t)
                                        Dim Conn As Connection = MT_Obj.MyConnection
                                        If Not IsNothing(Conn) Then
                                            If Not IsNothing(Parent) Then
                                                If Parent.Billing.LinkedToTik3(Conn, False) Then
                                                    Dim FoundUsers As List(Of User) = FindUsersFromMAC(NewMAC_INT, 0, Conn, False, -1, False)
                                                    For Each U As User In FoundUsers
                                                        ' While the current user has a non-zero short GUID,
                                                        ' another user with this MAC on a shared router
                                                        ' loses it. The case is logged with message 153, and
                                                        ' assigning "" re-enters this setter on that entry.
                                                        If Not U.Autorize.ShortGUID = Parent.Autorize.ShortGUID And Parent.Autorize.ShortGUID <> 0 Then
                                                            If Not Parent.Autorize.ShortGUID = U.Autorize.ShortGUID Then
                                                                WriteToLog(String.Format(Core_Base.Strings(153), value, Parent.Autorize.Client, U.Autorize.Client), False)
                                                                Dim FoundMAC As IP_MAC_Info = Nothing
                                                                FoundMAC = FindMACIndex(U, NewMAC_INT, -1)
                                                                If Not IsNothing(FoundMAC) Then FoundMAC.MAC = ""
                                                            End If
                                                        End If
                                                    Next
                                                    ' Only when the caller raised ChangeMACmakeAction
                                                    ' are DHCP and ARP record changes queued for each
                                                    ' linked router. They are collected first and pushed
                                                    ' after the router loop, and push failures are
                                                    ' logged.
                                                    If ChangeMACmakeAction Then
                                                        Dim DA3 As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Change, True, "")
                                                        If Not IsNothing(DA3) Then Actions.Add(New Object() {DA3, MT_Obj})
                                                        DA3 = New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Change, True, "")
                                                        If Not IsNothing(DA3) Then Actions.Add(New Object() {DA3, MT_Obj})
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    Try
                                        For Each Action As Object In Actions
                                            AddToActionStack(Action(0), Action(1))
                                        Next
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False, False)
                                    End Try
                                End If
                                ' A colon is inserted every two characters while keeping the input
                                ' case. For example, "aabbccddeeff" becomes "aa:bb:cc:dd:ee:ff",
                                ' and MAC_Upper keeps the uppercase copy.
                                Dim Pos As Int32 = 2
                                While Pos < value.Length
                                    value = value.Insert(Pos, ":")
                                    Pos += 3
                                End While
                                MAC_INT = NewMAC_INT
                                _MAC = value
                                MAC_Upper = _MAC.ToUpper()
                                If MyParams.Initialized Then MyParams.TriggerActions.Add(New TriggerActionInfo(Parent, TriggerAction.NetIdent))
                            End If
                        Else
                            MAC_INT = 0
                            _MAC = value
                            MAC_Upper = _MAC.ToUpper()
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                ' The flag is reset after every assignment, including rejected ones, so it must be
                ' set again right before each MAC change that should reach the routers.
                ChangeMACmakeAction = False
            End Set
        End Property

        Friend Property IP_INT As Int32
            Get
                ' Without static text this falls back to the PPP integer. The setter writes only
                ' the static integer.
                Return If(_IP.Length > 0, _IP_INT, PPP_IP_INT)
            End Get
            Set(ByVal value As Int32)
                _IP_INT = value
            End Set
        End Property

        ''' <summary>
        ''' Queues one ServiceAdrList change per current service on the given router. Each service
        ''' is resolved from its DstGUID, and errors are logged without rethrowing.
        ''' </summary>
        Private Sub CheckServicesAddrLists(ByVal MT_Obj As MikroTikObjects, Optional ByVal Priority As Boolean = False)
            Try
                With Parent
                    For I As Int32 = .Billing.CurServices.Count - 1 To 0 Step -1
                        Dim CurServicesItem As CurServiceInfo = .Billing.CurServices(I)
                        Dim DstGUID As Int64 = CurServicesItem.DstGUID
                        Dim DelayedAction As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.ServiceAdrList, FindServiceIndexFromGUID(DstGUID), DelayedAction2.ActionType.Change, Priority, "")
                        AddToActionStack(DelayedAction, MT_Obj)
                    Next
                End With
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Queues one wireless access-list change for this entry on the given router.
        ''' </summary>
        Private Sub CheckACL(ByVal MT_Obj As MikroTikObjects, Optional ByVal Priority As Boolean = False)
            Try
                Dim DelayedAction As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DelayedAction, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Queues a Remove action for each PPPActiveID entry that belongs to this router and has a
        ''' non-empty ID. The action does not name the entry, so several matches queue identical
        ''' actions.
        ''' </summary>
        Private Sub CheckPPPActiveID(ByVal MT_Obj As MikroTikObjects, Optional ByVal Priority As Boolean = False)
            Try
                For q As Int32 = PPPActiveID.Count - 1 To 0 Step -1
                    Dim Conn As Connection = MT_Obj.MyConnection
                    If Not IsNothing(Conn) Then
                        If PPPActiveID(q).TikName = Conn.GUID Then
                            If PPPActiveID(q).ID.Length > 0 Then
                                Dim DA3 As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.PPPactiveID, Nothing, DelayedAction2.ActionType.Remove, Priority, "")
                                AddToActionStack(DA3, MT_Obj)
                            End If
                        End If
                    End If
                Next

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Queues a PPP secret change; Priority is passed straight to the action, as in the sibling
        ''' helpers.
        ''' </summary>
        Private Sub CheckPPPUserID(ByVal MT_Obj As MikroTikObjects, Optional ByVal Priority As Boolean = False)
            Try
                Dim DA3 As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DA3, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Queues a HotSpot record change for this entry on the given router.
        ''' </summary>
        Private Sub CheckHotSpotID(ByVal MT_Obj As MikroTikObjects, Optional ByVal Priority As Boolean = False)
            Try
                Dim DA3 As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DA3, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

        ''' <summary>
        ''' Queues an ARP record change for this entry, the same action the MAC setter queues when
        ''' ChangeMACmakeAction is set.
        ''' </summary>
        Friend Sub CheckARPrecordID(ByVal MT_Obj As MikroTikObjects, Optional ByVal Priority As Boolean = False)
            Try
                Dim DA3 As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DA3, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Queues an interface IP change for this entry on the given router, and errors are logged
        ''' without rethrowing.
        ''' </summary>
        Friend Sub CheckInterfaceRecordID(ByVal MT_Obj As MikroTikObjects, Optional ByVal Priority As Boolean = False)
            Try
                Dim DA3 As New DelayedAction2(Nothing, Me, DelayedAction2.DelayedActionID.InterfaceIP, Nothing, DelayedAction2.ActionType.Change, Priority, "")
                AddToActionStack(DA3, MT_Obj)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

    End Class

End Class
End Namespace
