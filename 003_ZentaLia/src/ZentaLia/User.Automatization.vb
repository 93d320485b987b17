' Moves a user's billing record between groups and tariffs and fires the side effects each move
' needs. SetGroup resolves the target group, runs the old group's leave actions and the new
' group's enter actions (queued Telnet lines, linked scripts, router sync flags), then assigns the
' group and refreshes address lists. Before changing anything it calls CheckDiscountChange, so a
' timely-payment discount decides whether an automatically set personal fee survives.
' StartAutomatization does the same for a tariff change, treating Tarif as the tariff being left
' and TIND as the one entered, and turns services off and on from their lists;
' StartAutomatization2 does this with the client stop lists on Stage 0 and the client start lists
' on other stages. In both tariff routines Stage 1 enables only services marked BlockWithClient,
' and every routine logs exceptions instead of throwing.
Option Strict Off
Imports System.Web
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports MikroBILL.Server_Information
Imports MikroBILL.InvoiceInfo
Imports System.Data.Common

Namespace ZentaLia
Partial Class User
    Implements ICloneable

    Partial Class BillingInfo
        Implements ICloneable

        ''' <summary>
        ''' Resolves GroupName to a group and switches this record to it. It returns True only when
        ''' the group GUID actually changed, which tells the caller to recompute speed limits. An
        ''' empty or unknown name falls back to Core_Base.NullGroup. An unknown name of at least
        ''' three characters with CreateGroupIfNone builds a new GroupInfo and jumps straight to the
        ''' assignment. NotInitedUser suppresses the address-list refresh, and UpdateInRemote=False
        ''' suppresses the remote update. Any exception is logged and False is returned.
        ''' </summary>
        Friend Function SetGroup(ByVal GroupName As String, _
                                 Optional ByVal CreateGroupIfNone As Boolean = False,
                                 Optional ByVal NotInitedUser As Boolean = False,
                                 Optional ByVal UpdateInRemote As Boolean = True) As Boolean 'Возвращает, нужно ли обновлять лимиты скорости при добавлении в группу
            Try
                ' Snapshot of the current group. Me.Group is not replaced until after label 1, so
                ' Group and ggg both mean the old group throughout the transition block.
                Dim ggg As Settings.GroupInfo = Group
                Dim UpdateSpeedLimits As Boolean = False
                ' Default target, kept for an empty name and for an unknown name that is not
                ' created.
                Dim gggO As Settings.GroupInfo = Core_Base.NullGroup 'Устанавливаем нашу группу

                ' An empty name skips the lookup and drops into the null-group path below.
                If GroupName.Length = 0 Then
                Else
                    Dim gggt As Settings.GroupInfo = FindIndexCore.FindGroupIndex(GroupName)
                    If Not IsNothing(gggt) Then
                        gggO = gggt
                        ' A found group skips the null-group sync block and goes straight to the
                        ' GUID comparison.
                        GoTo 0
                    Else
                        ' Example: "ab" with CreateGroupIfNone is too short and ends in the null
                        ' group, while an unknown "abc" is built fresh.
                        If CreateGroupIfNone And GroupName.Length >= 3 Then
                            Dim newGRoup As New Settings.GroupInfo(GroupName, 0, "", 0, 0)
                            gggO = newGRoup
                            ' Jumping to 1 bypasses the GUID check. No discount check, Telnet,
                            ' scripts or remote update run for a newly created group, and the
                            ' function returns False.
                            GoTo 1
                        End If
                    End If
                End If

                ' Reached only when falling back to the null group. If it has fewer than two
                ' members, every MikroTik object with a sync handler gets queue-tree and
                ' address-list actions queued and is marked for sync.
                If Core_Base.NullGroup.UsersFromGroup.Count < 2 Then
                    For i1 = Core_Base.MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim buf6 As MikroTikObjects = Core_Base.MyParams.MTikObjects(i1)
                        If Not IsNothing(buf6.MT_Sync) Then
                            If Not IsNothing(buf6.MT_Sync) Then
                                buf6.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                                buf6.NeedToSync = True
                            End If
                        End If
                    Next
                End If
                ' Every path that reaches this line targets the null group.
                gggO = Core_Base.NullGroup
0:
                ' Nothing in this block runs when the target has the same GUID, so re-setting the
                ' current group only reapplies the assignment and returns False.
                If gggO.GUID <> ggg.GUID Then

                    ' Runs before Me.Group changes, passing the old group, new group and current
                    ' tariff GUIDs.
                    CheckDiscountChange(ggg.GUID, gggO.GUID, Tarif.GUID)


                    ' A target group with fewer than two members triggers the same router sync as
                    ' the null-group path, plus a recommendation refresh.
                    If gggO.UsersFromGroup.Count < 2 Then
                        For i1 = Core_Base.MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim buf6 As MikroTikObjects = Core_Base.MyParams.MTikObjects(i1)
                            If Not IsNothing(buf6.MT_Sync) Then
                                If Not IsNothing(buf6.MT_Sync) Then
                                    buf6.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                                    buf6.NeedToSync = True
                                End If
                            End If
                        Next
                        NeedToUpdateRecomendations = True
                    End If
                    ' Remembers the group being left.
                    _PrevGroupGUID = ggg.GUID

                    ' Leave commands of the old group, since Group is still the old one here.
                    ' Commands need at least two characters; after tag processing they are split
                    ' on CRLF and each line is appended to the connection's ActionStack. A
                    ' TelnetConnection other than 77777777777 targets the single matching
                    ' connection and is skipped if the lookup gives a negative index; 77777777777
                    ' sends the lines to every connection.
                    If Group.TelnetOffCommands.Length > 1 And Group.UseTelnet Then
                        If Group.TelnetConnection <> 77777777777 Then
                            Dim TelnetIND As Integer = FindIndexCore.FindTelnetIndexFromGUID(Group.TelnetConnection)
                            If TelnetIND > -1 Then
                                Dim s1 As String = Core_Base.ProcessTelnetTags(Me.Parent, Group.TelnetOffCommands)
                                Core_Base.MyParams.MyTelnetConnections(TelnetIND).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                            End If
                        Else
                            For i1 = Core_Base.MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                Dim s1 As String = Core_Base.ProcessTelnetTags(Me.Parent, Group.TelnetOffCommands)
                                Core_Base.MyParams.MyTelnetConnections(i1).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                            Next
                        End If
                    End If
                    ' Enter commands of the new group, routed the same way as the leave commands.
                    If gggO.TelnetOnCommands.Length > 1 And gggO.UseTelnet Then
                        If gggO.TelnetConnection <> 77777777777 Then
                            Dim TelnetIND As Integer = FindIndexCore.FindTelnetIndexFromGUID(gggO.TelnetConnection)
                            If TelnetIND > -1 Then
                                Dim s1 As String = Core_Base.ProcessTelnetTags(Me.Parent, gggO.TelnetOnCommands)
                                Core_Base.MyParams.MyTelnetConnections(TelnetIND).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                            End If
                        Else
                            For i1 = Core_Base.MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                Dim s1 As String = Core_Base.ProcessTelnetTags(Me.Parent, gggO.TelnetOnCommands)
                                Core_Base.MyParams.MyTelnetConnections(i1).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                            Next
                        End If
                    End If

                    ' Linked scripts run only for GUIDs above 9999 with UseScript set. The old
                    ' group's leave script runs before the new group's enter script, and each is
                    ' tagged with its own group GUID.
                    If Group.LinkedOffScriptGUID > 9999 And Group.UseScript Then
                        Dim SCI As ScriptInfo = FindIndexCore.FindScriptFromGUID2(Group.LinkedOffScriptGUID)
                        If Not IsNothing(SCI) Then
                            Core_Base.RunScript(SCI, Me.Parent, Settings.ScritStackObjectType.Group, Group.GUID)
                        End If
                    End If
                    If gggO.LinkedOnScriptGUID > 9999 And gggO.UseScript Then
                        Dim SCI As ScriptInfo = FindIndexCore.FindScriptFromGUID2(gggO.LinkedOnScriptGUID)
                        If Not IsNothing(SCI) Then
                            Core_Base.RunScript(SCI, Me.Parent, Settings.ScritStackObjectType.Group, gggO.GUID)
                        End If
                    End If
                    ' From here on the function reports that speed limits must be recomputed, and
                    ' it also raises NeedToUpdateSpeedLimits on the record.
                    UpdateSpeedLimits = True

                    If UpdateInRemote Then Core_Base.UpdateUserInREMOTE(Me.Parent,)

                    Me.Parent.ActiveState.LastActivityFromTikGUID = 0

                    Me.NeedToUpdateSpeedLimits = True
                End If
1:
                ' The assignment happens on every path without an exception, including the
                ' unchanged-GUID and newly created cases.
                Me.Group = gggO
                ' When moving from a group with OutInterface2 to one without, a non-empty
                ' LanFromBallance is cleared to the new group's empty value. Otherwise it is left
                ' alone.
                If ggg.OutInterface2.Length > 0 Then
                    If gggO.OutInterface2.Length = 0 Then
                        If Me.LanFromBallance.Length > 0 Then
                            If Me.LanFromBallance <> gggO.OutInterface2 Then
                                Me.LanFromBallance = gggO.OutInterface2
                            End If
                        End If

                    End If
                End If

                ' Uninitialised users skip this. For others, a change of group name (not just
                ' GUID) refreshes the address lists on every IP/MAC binding, walked from last to
                ' first.
                If NotInitedUser = False Then
                    If ggg.Name <> gggO.Name Then
                        For i2 = Me.Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            With Me.Parent.Autorize.IP_MAC(i2)
                                .RefreshAddressLists()
                            End With
                        Next
                    End If
                End If
                Return UpdateSpeedLimits
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Disables, then enables, services for a move from Tarif to TIND. First, each service in
        ''' Tarif's ...2 list that the user currently holds, and that still has a definition, is
        ''' disabled. Then each service in TIND's list that the user lacks is enabled according to
        ''' BlockWithClient and Stage. NoWaitCash is passed through to every enable and disable
        ''' call. TIND must not be Nothing: dereferencing it raises an exception after the disables
        ''' have run, and that exception is caught and logged.
        ''' </summary>
        Friend Sub StartAutomatization2(ByVal TIND As Settings.TarifInfo, ByVal Stage As Integer, Optional NoWaitCash As Boolean = False)
            Try
                If Stage = 0 Then
                    For Each ID In Tarif.ClientStopServicesListGUIDs2 ' ' ''отключаем отключаемые сервисы ???
                        Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, ID)
                        If Not IsNothing(srcS) Then
                            Dim dstS As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(ID)
                            If Not IsNothing(dstS) Then
                                Core_Base.ProcessServiceDisable(dstS, Me.Parent, , , , , , , NoWaitCash)
                            End If
                        End If
                    Next
                    For Each ID In TIND.ClientStopServicesListGUIDs '  'подключаем подключаемые сервисы
                        Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, ID)
                        If IsNothing(srcS) Then
                            Dim dstS As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(ID)
                            If Not IsNothing(dstS) Then
                                ' In this Stage 0 branch only the first condition can hold, so
                                ' only services with BlockWithClient False are enabled here.
                                If dstS.BlockWithClient = False And Stage = 0 Then
                                    Core_Base.ProcessServiceEnable(dstS, Parent, , , , , , , NoWaitCash)
                                ElseIf dstS.BlockWithClient = True And Stage = 1 Then
                                    Core_Base.ProcessServiceEnable(dstS, Parent, , , , , True, , NoWaitCash)
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Any Stage other than 0 uses the start lists.
                    For Each ID In Tarif.ClientStartServicesListGUIDs2 ' ' ''отключаем отключаемые сервисы
                        Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, ID)
                        If Not IsNothing(srcS) Then
                            Dim dstS As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(ID)
                            If Not IsNothing(dstS) Then
                                Core_Base.ProcessServiceDisable(dstS, Me.Parent, , , , , , , NoWaitCash)
                            End If
                        End If
                    Next
                    For Each ID In TIND.ClientStartServicesListGUIDs '  'подключаем подключаемые сервисы
                        Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, ID)
                        If IsNothing(srcS) Then
                            Dim dstS As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(ID)
                            If Not IsNothing(dstS) Then
                                ' Stage is not 0 in this branch, so only the second condition can
                                ' apply. With Stage 1, services with BlockWithClient True are
                                ' enabled with the extra True argument; any other Stage enables
                                ' nothing.
                                If dstS.BlockWithClient = False And Stage = 0 Then
                                    Core_Base.ProcessServiceEnable(dstS, Parent, , , , , , , NoWaitCash)
                                ElseIf dstS.BlockWithClient = True And Stage = 1 Then
                                    Core_Base.ProcessServiceEnable(dstS, Parent, , , , , True, , NoWaitCash)
                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Carries out a tariff switch from Tarif, the tariff being left, to TIND, the one entered.
        ''' TIND may be Nothing, in which case only the leave actions run. Stage 0 does the whole
        ''' switch (Telnet, scripts, activation time, archive handling, service toggling) and then
        ''' enables TIND's enter services with BlockWithClient False. Any other Stage runs only the
        ''' final enter loop, which on Stage 1 enables just the BlockWithClient services and on
        ''' other values enables nothing.
        ''' </summary>
        Friend Sub StartAutomatization(ByVal TIND As Settings.TarifInfo, ByVal Stage As Integer, Optional NoWaitCash As Boolean = False)
            Try
                If Stage = 0 Then
                    ' Telnet routing matches SetGroup: at least two characters are needed, and the
                    ' lines go to one connection unless TelnetConnection is 77777777777, which
                    ' sends them to every connection.
                    If Tarif.TelnetOffCommands.Length > 1 And Tarif.UseTelnet Then
                        If Tarif.TelnetConnection <> 77777777777 Then
                            Dim TelnetIND As Integer = FindIndexCore.FindTelnetIndexFromGUID(Tarif.TelnetConnection)
                            If TelnetIND > -1 Then
                                Dim s1 As String = Core_Base.ProcessTelnetTags(Parent, Tarif.TelnetOffCommands)
                                Core_Base.MyParams.MyTelnetConnections(TelnetIND).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                            End If
                        Else
                            For i1 = Core_Base.MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                Dim s1 As String = Core_Base.ProcessTelnetTags(Me.Parent, Tarif.TelnetOffCommands)
                                Core_Base.MyParams.MyTelnetConnections(i1).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                            Next
                        End If
                    End If
                    If Not IsNothing(TIND) Then

                        If TIND.TelnetOnCommands.Length > 1 And TIND.UseTelnet Then
                            If TIND.TelnetConnection <> 77777777777 Then
                                Dim TelnetIND As Integer = FindIndexCore.FindTelnetIndexFromGUID(TIND.TelnetConnection)
                                If TelnetIND > -1 Then
                                    Dim s1 As String = Core_Base.ProcessTelnetTags(Me.Parent, TIND.TelnetOnCommands)
                                    Core_Base.MyParams.MyTelnetConnections(TelnetIND).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                                End If
                            Else
                                For i1 = Core_Base.MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                    Dim s1 As String = Core_Base.ProcessTelnetTags(Me.Parent, TIND.TelnetOnCommands)
                                    Core_Base.MyParams.MyTelnetConnections(i1).TelnetBG.ActionStack.AddRange(Split(s1, vbCrLf))
                                Next
                            End If
                        End If
                    End If
                    ' The leave script needs a GUID above 9999, while the enter script at the next
                    ' check needs one only above 999.
                    If Tarif.LinkedOffScriptGUID > 9999 And Tarif.UseScript Then
                        Dim SCI As ScriptInfo = FindIndexCore.FindScriptFromGUID2(Tarif.LinkedOffScriptGUID)
                        If Not IsNothing(SCI) Then
                            Core_Base.RunScript(SCI, Parent, Settings.ScritStackObjectType.Tarif, Tarif.GUID)
                        End If
                    End If
                    If Not IsNothing(TIND) Then
                        If TIND.LinkedOnScriptGUID > 999 And TIND.UseScript Then
                            Dim SCI As ScriptInfo = FindIndexCore.FindScriptFromGUID2(TIND.LinkedOnScriptGUID)
                            If Not IsNothing(SCI) Then
                                Core_Base.RunScript(SCI, Parent, Settings.ScritStackObjectType.Tarif, TIND.GUID)
                            End If
                        End If
                    End If
                    ' The activation time is stamped on every Stage 0 call, whether or not TIND is
                    ' Nothing.
                    CurrTarifActivated = Now


                    '' ''отключаем тариф клиенту
                    If Not IsNothing(TIND) AndAlso Not TIND.Archive Then
                        ' Runs whenever a new tariff is given and not archived, not only when
                        ' leaving an archived one.
                        RefIPAfterArchive()
                    End If
                    ' Checks the tariff being left; if it is archived, LastActiveTime2 is set to
                    ' now and StopedDate to Date.MaxValue.
                    If Tarif.Archive Then
                        Parent.Billing.LastActiveTime2 = Now
                        Parent.Billing.StopedDate = Date.MaxValue
                    End If


                    ' Services the user holds from Tarif's leave list are disabled through the
                    ' handler's own DstService rather than through a fresh definition lookup.
                    For Each _ID In Tarif.LeaveTariffServicesListGUIDs ' ''отключаем незначимые сервисы
                        Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, _ID)
                        If Not IsNothing(srcS) Then
                            Dim dstS As Settings.CustomServiceInfo = srcS.DstService
                            If Not IsNothing(dstS) Then
                                Core_Base.ProcessServiceDisable(dstS, Parent, , , , , , Nothing, , NoWaitCash)
                            End If
                        End If
                    Next
                    If Not IsNothing(TIND) Then
                        ' Services in TIND's EnterTariffServicesListGUIDs2 are also disabled if
                        ' the user has them, before anything is enabled.
                        For Each _ID In TIND.EnterTariffServicesListGUIDs2 ' ''отключаем незначимые сервисы
                            Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, _ID)
                            If Not IsNothing(srcS) Then
                                Dim dstS As Settings.CustomServiceInfo = srcS.DstService
                                If Not IsNothing(dstS) Then
                                    Core_Base.ProcessServiceDisable(dstS, Parent, , , , , , Nothing, , NoWaitCash)
                                End If
                            End If
                        Next
                    End If


                    ' Services in Tarif's LeaveTariffServicesListGUIDs2 are enabled when the user
                    ' lacks them, and TIND is passed so the enable call receives the incoming
                    ' tariff.
                    For Each _ID In Tarif.LeaveTariffServicesListGUIDs2 ' ''включаем подключаемые сервисы отключаемые в следующем тарифе !!!
                        Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, _ID)
                        If IsNothing(srcS) Then
                            Dim dstS As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(_ID)
                            If Not IsNothing(dstS) Then
                                Core_Base.ProcessServiceEnable(dstS, Parent, , , , , , , NoWaitCash, , TIND)
                            End If
                        End If
                    Next
                End If
                ' Runs for every Stage. Example: a service in this list that the user lacks, with
                ' BlockWithClient False, is enabled on the Stage 0 call. One with BlockWithClient
                ' True waits for a Stage 1 call. A service the user already holds is skipped.
                If Not IsNothing(TIND) Then
                    For Each ID In TIND.EnterTariffServicesListGUIDs ' 'подключаем подключаемые сервисы
                        Dim srcS As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(Parent, ID)
                        If IsNothing(srcS) Then
                            Dim dstS As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(ID)
                            If Not IsNothing(dstS) Then
                                If dstS.BlockWithClient = False And Stage = 0 Then
                                    Core_Base.ProcessServiceEnable(dstS, Parent, , , , , , , NoWaitCash, , TIND)
                                ElseIf dstS.BlockWithClient = True And Stage = 1 Then
                                    Core_Base.ProcessServiceEnable(dstS, Parent, , , , , True, , NoWaitCash, , TIND)
                                End If

                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Decides whether an automatically set personal fee survives a group or tariff change.
        ''' With timely-payment discounts on, it takes the first discount found, scanning from the
        ''' end of the list, whose LinkedGUIDs holds GUID1, GUID2, GUID3 or 12211221122112. If that
        ''' discount has SaveDiscountAtTariffChange set, nothing changes. If discounts are off,
        ''' nothing matches, or the flag is off, the fee is reset, but only when
        ''' PersonalFeeAutomaticChanged is True, so manually set fees are kept.
        ''' </summary>
        Friend Sub CheckDiscountChange(ByVal GUID1 As Long, ByVal GUID2 As Long, ByVal GUID3 As Long)
            Try
                If Core_Base.MyParams.UseTimelyPaymentDiscount Then
                    Dim tpdi As Settings.TimelyPaymentDiscountInfo = Nothing
                    ' Reverse scan. Example: with discounts [A linked to the tariff, B linked to
                    ' the old group], B at the higher index is checked first and wins, so only B's
                    ' flag counts.
                    For i1 = Core_Base.MyParams.TimelyPaymentDiscounts.Count - 1 To 0 Step -1
                        With Core_Base.MyParams.TimelyPaymentDiscounts(i1)
                            If .LinkedGUIDs.IndexOf(GUID1) > -1 Or .LinkedGUIDs.IndexOf(GUID2) > -1 Or .LinkedGUIDs.IndexOf(GUID3) > -1 Or .LinkedGUIDs.IndexOf(12211221122112) > -1 Then
                                tpdi = Core_Base.MyParams.TimelyPaymentDiscounts(i1)
                                Exit For
                            End If
                        End With
                    Next
                    If IsNothing(tpdi) Then GoTo 0
                    If tpdi.SaveDiscountAtTariffChange = False Then GoTo 0
                    GoTo 1
                End If
0:
                ' The reset returns the fee to 0 and the algorithm to AsInTariff. It also clears
                ' the flag, so a repeated call changes nothing.
                If PersonalFeeAutomaticChanged Then
                    PersonalFeeAutomaticChanged = False
                    PersonalFee = 0
                    PersonalFeeAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                End If
1:
            Catch ex As Exception
                Core_Base.ErrorToLog(ex)
            End Try
        End Sub

    End Class


End Class
End Namespace
