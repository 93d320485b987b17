' Answers a PHP terminal's request for one client's live or billing status. The fourth path
' segment, upper-cased, picks the property. With no Value the handler replies with the current
' value. With a Value, only BLOCKED and LOCKEDFOREDITING accept a boolean write, and only after a
' cashier permission check; every other property answers with a read-only error. Each reply goes
' through SBG.MakePHPanswer and SendToPHP, or through SendPHPerror, and is tagged with the request
' path rejoined by dots. Every handled case exits the sub, so only unmatched or too-deep paths
' reach the final Bad_Path error.
Imports Renci.SshNet
Imports System.Net.Sockets
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json.Linq
Namespace ZentaLia
Partial Module PHP_Core
    ''' <summary>
    ''' CMD_Level is ByRef and is overwritten with 3 before any dispatch, so the caller sees that
    ''' level afterwards. Value is Nothing for a read request; for a write it is expected to carry a
    ''' "value" entry.
    ''' </summary>
    Friend Sub PHP_Client_StatusInfo(ByRef Path As List(Of String), ByRef CMD_Level As Integer, Usr As User, SBG As ServiceBG, CIND As Settings.CashierInfo, client As TcpClient,
                                     Value As Dictionary(Of String, Object), PHPterminl As Settings.ConnectedPHPTerminalInfo, ByRef BasePathLevel As Integer, dict As Dictionary(Of String, Object))
        ' !!!!! start
        ' redirectivlly lvl 3  /cmd
        ' .status              return info status from sockets 
        ' !!!! base path
        '  .AuthorizedAt
        '  .CurrentSpeedIn
        '  .CurrentSpeedOut
        '  .CurrentSpeedLimitIn
        '  .CurrentSpeedLimitOut
        '  .IsRemoved
        '  .IsReserving
        '  .IsTurbo
        '  .IsWebAutorized
        '  .IsPromisedPaymentAllowed
        '  .NeedDelayedFee
        '  .HostName
        '  .Traffic
        '  .TrafficOut

        CMD_Level = 3
        '.status              return info status from sockets 
        ''usr/uGUID/activegui.status info user active gui status
        If BasePathLevel - 1 <= CMD_Level Then
            ' This needs Path to hold at least four segments, because index 3 is read directly.
            ' Upper-casing makes the property names match regardless of case, so "isTurbo" and
            ' "ISTURBO" reach the same case.
            Dim cmd As String = Path(3).ToUpper
            Select Case cmd
                Case "AUTHORIZEDAT"
                    ' Leaving the Select here skips the remaining code and falls through to the
                    ' Bad_Path error at the end of the sub.
                    If BasePathLevel - 1 > CMD_Level Then Exit Select


                    Dim sb As New System.Text.StringBuilder
                    sb.Append("[")
                    ' The values are copied into a local list first, so the reverse loop indexes a
                    ' fixed snapshot rather than the user's collection.
                    Dim getsortedListOfLANsInGatePreVIew As New List(Of Long)
                    getsortedListOfLANsInGatePreVIew.AddRange(Usr.ActiveState.LastActivityTiksGUID)
                    ' Walks the list backwards and adds a comma after every element except the one
                    ' at index 0. For example, values 10, 20, 30 produce "[30,20,10]", and an
                    ' empty list produces "[]".
                    For i As Integer = getsortedListOfLANsInGatePreVIew.Count - 1 To 0 Step -1
                        sb.Append(getsortedListOfLANsInGatePreVIew(i) & If(i > 0, ",", ""))
                    Next
                    sb.Append("]")
                    ' The answer echoes the request path: the segments are joined with dots by
                    ' MyJoin and any trailing dots are trimmed. The False argument is passed
                    ' unchanged to SendToPHP in every reply.
                    SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(sb.ToString, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                    sb.Clear()
                    sb = Nothing
                    Exit Sub
                Case "BALLANCINGINTERFACE"
                    ' This is read-only: it builds a JSON array of one-key objects, each mapping a
                    ' ParentTik to the GUID of its resolved interface.
                    If IsNothing(Value) Then
                        Dim getUniqueLinks As New List(Of User.BillingInfo.LansAndTiks)

                        getUniqueLinks.AddRange(Usr.Billing.LanFromBallance)
                        Dim sb As New System.Text.StringBuilder
                        sb.Append("[")

                        For Each ite As User.BillingInfo.LansAndTiks In getUniqueLinks
                            ' An entry is skipped when its ParentTik resolves to no connection or
                            ' its DstInterface name resolves to no interface. Such links are left
                            ' out of the answer rather than reported as errors.
                            Dim getserver As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(ite.ParentTik)
                            If IsNothing(getserver) Then Continue For
                            Dim getINterface As InterfaceBallanceInfo = FindIndexCore.FindInterfaceFromName(getserver, ite.DstInterface)
                            If IsNothing(getINterface) Then Continue For
                            ' Each kept link adds an object like {"5":"abc"} followed by a comma.
                            ' Keys and values are written without escaping.
                            sb.Append("{" & Chr(34) & ite.ParentTik & Chr(34) & ":" & Chr(34) & getINterface.GUID & Chr(34) & "},")
                        Next
                        ' Any appended object is at least eight characters long, so a length above
                        ' 3 means at least one object was written and its trailing comma is
                        ' removed. With no objects, only "[" is present and the result is "[]".
                        If sb.Length > 3 Then sb.Remove(sb.Length - 1, 1)
                        sb.Append("]")
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(sb.ToString, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        sb.Clear()
                        sb = Nothing
                        Exit Sub
                    Else
                        ' Supplying a value for this read-only property returns ReadonlyErr with
                        ' an empty detail.
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                        Exit Sub
                    End If
                Case "BLOCKED"
                    ' /usr/uGUID/activegui.BLOCKED
                    'Value is nothing
                    If IsNothing(Value) Then
                        ' The read reports the inverse of Autorize.Enabled, so a client that is
                        ' not enabled reads as blocked (true).
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Not Usr.Autorize.Enabled, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                        'value is boolean
                    ElseIf IsBoolean(Value.Item("value")) Then
                        ' Changing the blocked state needs the EditClient cashier permission.
                        If CIND.CheckPermission(Core_Base.CashierPermission.EditClient) Then
                            ' The OK answer is sent before the field is changed and before the
                            ' action log is written.
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                            ' The value is stored inverted: writing true sets Enabled to False,
                            ' which matches how the read side reports it.
                            Usr.Autorize.Enabled = Not Value.Item("value")
                            ' The change is logged as ClientEdited, initiated by CashierAPI, with
                            ' the cashier's GUID and the client's short GUID.
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.ClientEdited, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0L, Usr.Autorize.Client, "", "")
                        Else
                            ' The permission error carries the cashier's login as its detail text.
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub
                Case "LOCKEDFOREDITING"
                    ' /usr/uGUID/activegui.LockedForEditing
                    'Value is nothing
                    If IsNothing(Value) Then
                        ' The read returns the inverse of Billing.Locked. Writes store the inverse
                        ' too, so a value written here reads back unchanged.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Not Usr.Billing.Locked, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                        'value is boolean
                    ElseIf IsBoolean(Value.Item("value")) Then
                        ' Unlike BLOCKED, this write needs the Administration permission rather
                        ' than EditClient. The reply order and the logging are the same as in
                        ' BLOCKED.
                        If CIND.CheckPermission(Core_Base.CashierPermission.Administration) Then
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                            Usr.Billing.Locked = Not Value.Item("value")
                            Core_Base.WriteActionLog(Core_Base.InitiatorAction.ClientEdited, Core_Base.InitiatorType.CashierAPI, CIND.GUID, Usr.Autorize.ShortGUID, 0L, Usr.Autorize.Client, "", "")
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Number, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub
                Case "BLOCKREASON"
                    ' /usr/uGUID/activegui.BlockReason
                    If IsNothing(Value) Then
                        ' The block reason is sent as its integer value, so the PHP side receives
                        ' a number rather than a name.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Usr.Billing.BlockReason), Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "DELAYEDFEEBLOCKREASON"
                    ' /usr/uGUID/activegui.delayedFeeBlockReason
                    If IsNothing(Value) Then
                        ' Sent as an integer in the same way as BLOCKREASON, but taken from the
                        ' delayed-fee reason field.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CInt(Usr.Billing.DelayedFeeBlockReason), Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "BLOCKLIMIT"
                    ' /usr/uGUID/activegui.BlockLimit
                    If IsNothing(Value) Then
                        ' The limit is the negated credit; for example, a MyCredit of 500 is
                        ' reported as -500.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(-Usr.Billing.MyCredit, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "CURRENTSPEEDIN"
                    ' /usr/uGUID/activegui.CurrentSpeedIn
                    If IsNothing(Value) Then
                        ' CurRx is the live incoming rate from ActiveState. The configured
                        ' incoming limit comes from Billing.SetRx in CURRENTSPEEDLIMITIN.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.CurRx, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "CURRENTSPEEDOUT"
                    ' /usr/uGUID/activegui.CurrentSpeedOut
                    If IsNothing(Value) Then
                        ' CurTx is the live outgoing counterpart of CurRx.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.CurTx, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "CURRENTSPEEDLIMITIN"
                    ' /usr/uGUID/activegui.CurrentSpeedLimitIn
                    If IsNothing(Value) Then
                        ' This reports the configured incoming limit from billing, not the
                        ' measured rate.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.SetRx, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "CURRENTSPEEDLIMITOUT"
                    ' /usr/uGUID/activegui.CurrentSpeedLimitOut
                    If IsNothing(Value) Then
                        ' This reports the configured outgoing limit from billing.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.SetTx, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "HOSTNAME"
                    ' /usr/uGUID/activegui.HostName
                    If IsNothing(Value) Then
                        ' The host name comes from the live ActiveState, not from billing data.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.HostName, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISARCHIVED"
                    ' /usr/uGUID/activegui.IsArchived
                    If IsNothing(Value) Then
                        ' Reports the Archive flag of the client's tariff, not a flag on the
                        ' client itself.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Tarif.Archive, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "RECOMENDEDPAY"
                    ' /usr/uGUID/activegui.RecomendedPay
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.RecomendedPay, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISCONNECTED"
                    ' /usr/uGUID/activegui.IsConnected
                    If IsNothing(Value) Then
                        ' Reports the billing Connected flag.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Connected, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISPROMISEDPAYMENTALLOWED"
                    ' /usr/uGUID/activegui.IsPromisedPaymentAllowed
                    If IsNothing(Value) Then
                        ' Element 2 of the array returned by GetTurboAndPromisePay(Usr, True,
                        ' False, False) is converted with CBool. ISRESERVATIONALLOWED uses element
                        ' 12 of the same call.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CBool(Core_Base.GetTurboAndPromisePay(Usr, True, False, False)(2)), Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISPROMISEDPAYMENT"
                    ' /usr/uGUID/activegui.IsPromisedPayment
                    If IsNothing(Value) Then
                        ' A promised payment counts as active whenever DelayedFeeGUID is positive,
                        ' so 0 or a negative value reads as false.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.DelayedFeeGUID > 0, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISREMOVED"
                    ' /usr/uGUID/activegui.IsRemoved
                    If IsNothing(Value) Then
                        ' Date.MaxValue marks a client that has not been removed; any other
                        ' RemovedDate reads as removed.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.RemovedDate <> Date.MaxValue, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISRESERVING"
                    ' /usr/uGUID/activegui.isReserving
                    If IsNothing(Value) Then
                        ' Reserving is true when ReservingParentGUID is positive.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.ReservingParentGUID > 0, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISRESERVATIONALLOWED"
                    ' /usr/uGUID/activegui.IsReservationAllowed
                    If IsNothing(Value) Then
                        ' Uses the same call and arguments as ISPROMISEDPAYMENTALLOWED but reads
                        ' element 12.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(CBool(Core_Base.GetTurboAndPromisePay(Usr, True, False, False)(12)), Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISTURBO"
                    ' /usr/uGUID/activegui.isTURBO
                    If IsNothing(Value) Then
                        ' Turbo is true when TurboGUID is positive.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.TurboGUID > 0, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "ISWEBAUTORIZED"
                    ' /usr/uGUID/activegui.IsWebAutorized
                    If IsNothing(Value) Then
                        ' The web authorization flag comes from the live ActiveState.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.ActiveState.WebAutorized, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "LASTACTIVETIME"
                    ' /usr/uGUID/activegui.LASTACTIVETIME
                    If IsNothing(Value) Then
                        ' Reports Billing.LastActiveTime2 under the LASTACTIVETIME name.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.LastActiveTime2, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "TRAFFIC"
                    ' /usr/uGUID/activegui.Traffic
                    If IsNothing(Value) Then
                        ' Reports Billing.Traffic; the outgoing counter is reported separately by
                        ' TRAFFICOUT.
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.Traffic, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

                Case "TRAFFICOUT"
                    ' /usr/uGUID/activegui.TrafficOut
                    If IsNothing(Value) Then
                        SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer(Usr.Billing.TrafficOut, Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False) : Exit Sub
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub
                ' This is an action triggered by a request without a value; sending a value is
                ' rejected as read-only.
                Case "DISCONNECTCLIENT"
                    ' /usr/uGUID/activegui.DisconnectClient
                    If IsNothing(Value) Then
                        ' The disconnect runs before the OK is sent, the reverse of the BLOCKED
                        ' order. It is recorded with initiator type Cashier, not CashierAPI, and
                        ' this case writes no action log itself.
                        If CIND.CheckPermission(Core_Base.CashierPermission.EditClient) Then
                            Core_Base.UserDisconnect(Usr, Core_Base.InitiatorType.Cashier, CIND.GUID)
                            SBG.SendToPHP(PHPterminl, SBG.MakePHPanswer("OK", Path.ToArray.MyJoin(".").TrimEnd("."c), ServiceBG.PHP_State.GoodAction), False)
                        Else
                            SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Permissoins, Path.ToArray.MyJoin(".").TrimEnd("."c), CIND.CashierLogin)
                        End If
                    Else
                        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.ReadonlyErr, Path.ToArray.MyJoin(".").TrimEnd("."c), "")
                    End If
                    Exit Sub

            End Select
        End If
        ' This is reached when BasePathLevel - 1 exceeds 3, when Path(3) matches no case, or
        ' through the Exit Select in AUTHORIZEDAT. It replies Bad_Path with the detail "Unknown
        ' path!".
        SBG.SendPHPerror(PHPterminl, ServiceBG.PHP_State.Bad_Path, Path.ToArray.MyJoin(".").TrimEnd("."c), "Unknown path!")
    End Sub


End Module
End Namespace
