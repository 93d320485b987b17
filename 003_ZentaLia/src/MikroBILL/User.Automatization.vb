' Applies the side effects of moving a user's billing record from one group to another and from
' one tariff to another. SetGroup resolves the target group. When the target's GUID differs from
' the current one, it runs CheckDiscountChange, queues the old group's telnet off-commands and the
' new group's on-commands, runs the linked scripts, requests sync and speed-limit updates, and
' only then assigns Group. StartAutomatization and StartAutomatization2 do the same kind of work
' for a tariff switch. They read the tariff being left from Tarif and the tariff being entered
' from the TIND argument, and they enable or disable linked services by stage. Each method catches
' its own exceptions and passes them to ErrorToLog instead of rethrowing.
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Class User
    Implements ICloneable


    Partial Friend Class BillingInfo
        Implements ICloneable


        ''' <summary>
        ''' Returns True only when the group GUID actually changed. Returns False for an unchanged
        ''' GUID, for a newly created group, and after a caught exception. Group itself is
        ''' reassigned on every path that reaches applygroup.
        ''' </summary>
        Friend Function SetGroup(ByVal GroupName As String, Optional ByVal CreateGroupIfNone As Boolean = False, Optional ByVal NotInitedUser As Boolean = False, Optional ByVal UpdateInRemote As Boolean = True) As Boolean
            Try
                ' Group is not reassigned until applygroup, so every use of Group before that
                ' point still means the old group, and preGRP keeps that same old group for the
                ' later comparisons.
                Dim preGRP As GroupInfo = Group
                Dim NewGrp As GroupInfo = NullGroup
                Dim GRPChanged As Boolean = False
                ' An empty name skips the lookup and falls through to the null-group handling
                ' below. A name that is neither found nor created falls through the same way.
                If GroupName.Length = 0 Then

                Else
                    ' A match jumps to continline, which skips both the null-group sync request
                    ' and the reset of NewGrp to NullGroup.
                    Dim NewGRPR As GroupInfo = FindGroupIndex(GroupName)
                    If IsNothing(NewGRPR) = False Then
                        NewGrp = NewGRPR
                        GoTo continline
                    ElseIf CreateGroupIfNone And GroupName.Length >= 3 Then
                        ' Creation needs CreateGroupIfNone and a name of at least three
                        ' characters, so "AB" with creation enabled still ends on the null group.
                        ' Jumping to applygroup skips the whole change block: no discount check,
                        ' telnet, scripts or remote update run, and GRPChanged stays False.
                        Dim CreatedGrp As New GroupInfo(GroupName, 0, "", 0, 0)
                        NewGrp = CreatedGrp
                        GoTo applygroup
                    End If
                End If

                ' Reached only when the target is the null group. If it has fewer than two users,
                ' each MTikObjects entry with an MT_Sync gets OnlyQueueTree and OnlyAdrList
                ' appended and NeedToSync set.
                If NullGroup.UsersFromGroup.Count < 2 Then
                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim MTO = MyParams.MTikObjects(i)
                        If IsNothing(MTO.MT_Sync) = False Then
                            If IsNothing(MTO.MT_Sync) = False Then
                                MTO.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                                MTO.NeedToSync = True
                            End If
                        End If
                    Next
                End If

                NewGrp = NullGroup
continline:
                ' Change handling is keyed on GUID, not name. Moving a user to the group they
                ' already have skips telnet, scripts and the remote update, and returns False.
                If NewGrp.GUID <> preGRP.GUID Then
                    ' Passes the old group, the new group and the current tariff GUID, so a
                    ' discount linked to any of the three can match.
                    CheckDiscountChange(preGRP.GUID, NewGrp.GUID, Tarif.GUID)


                    ' Makes the same sync request when the group being entered has fewer than two
                    ' users, and also flags recommendations for an update.
                    If NewGrp.UsersFromGroup.Count < 2 Then
                        For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim MTO = MyParams.MTikObjects(i)
                            If IsNothing(MTO.MT_Sync) = False Then
                                If IsNothing(MTO.MT_Sync) = False Then
                                    MTO.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyQueueTree, SyncStates.SyncActions.OnlyAdrList})
                                    MTO.NeedToSync = True
                                End If
                            End If
                        Next
                        NeedToUpdateRecomendations = True
                    End If

                    _PrevGroupGUID = preGRP.GUID

                    ' Group is still the old group here, so these are its off-commands. The
                    ' commands must be longer than one character. The processed text is split on
                    ' vbNewLine and each line is appended to ActionStack.
                    If Group.TelnetOffCommands.Length > 1 And Group.UseTelnet Then
                        ' A single connection is looked up by GUID and skipped when the index is
                        ' -1. When TelnetConnection equals 77777777777, the commands are queued on
                        ' every connection in MyTelnetConnections instead.
                        If Group.TelnetConnection <> 77777777777 Then
                            Dim ind = FindTelnetIndexFromGUID(Group.TelnetConnection)
                            If ind > -1 Then MyParams.MyTelnetConnections(ind).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, Group.TelnetOffCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                        Else
                            For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                MyParams.MyTelnetConnections(i).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, Group.TelnetOffCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                            Next
                        End If
                    End If
                    ' Mirrors the off-command block for the new group's on-commands, which are
                    ' queued after the old group's off-commands.
                    If NewGrp.TelnetOnCommands.Length > 1 And NewGrp.UseTelnet Then
                        If NewGrp.TelnetConnection <> 77777777777 Then
                            Dim ind = FindTelnetIndexFromGUID(NewGrp.TelnetConnection)
                            If ind > -1 Then MyParams.MyTelnetConnections(ind).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, NewGrp.TelnetOnCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                        Else
                            For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                MyParams.MyTelnetConnections(i).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, NewGrp.TelnetOnCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                            Next
                        End If
                    End If
                    ' The old group's off-script runs before the new group's on-script. Each
                    ' script needs UseScript, a linked GUID above 9999 and a successful lookup.
                    If Group.LinkedOffScriptGUID > 9999 And Group.UseScript Then
                        Dim script As ScriptInfo = FindScriptFromGUID2(Group.LinkedOffScriptGUID)
                        If IsNothing(script) = False Then
                            RunScript(script, Parent, ScritStackObjectType.Group, Group.GUID, False)
                        End If
                    End If
                    If NewGrp.LinkedOnScriptGUID > 9999 And NewGrp.UseScript Then
                        Dim script As ScriptInfo = FindScriptFromGUID2(NewGrp.LinkedOnScriptGUID)
                        If IsNothing(script) = False Then
                            RunScript(script, Parent, ScritStackObjectType.Group, NewGrp.GUID, False)
                        End If
                    End If
                    GRPChanged = True
                    ' Callers pass False for UpdateInRemote to skip the remote update; the local
                    ' flags and the balance interface are still refreshed.
                    If UpdateInRemote Then UpdateUserInREMOTE(Parent, Nothing, -1)
                    NeedToUpdateSpeedLimits = True
                    Parent.UpdateBalanceInterface()
                End If
applygroup:
                Group = NewGrp
                ' _LanFromBallance is emptied under a lock on itself, and only when the GUID
                ' changed.
                If GRPChanged Then
                    SyncLock _LanFromBallance
                        _LanFromBallance.Clear()
                    End SyncLock
                End If


                ' The refresh compares names rather than GUIDs, so it also runs on the
                ' created-group path whenever the name differs. Passing NotInitedUser as True
                ' skips it for every IP_MAC entry.
                If NotInitedUser = False Then
                    If preGRP.Name <> NewGrp.Name Then
                        For iA = Parent.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            With Parent.Autorize.IP_MAC(iA)
                                .RefreshAddressLists(True, False, False, False)
                            End With
                        Next
                    End If
                End If

                Return GRPChanged


            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' Reached only after a logged exception; Nothing converts to False for a Boolean
            ' return.
            Return Nothing
        End Function

        ''' <summary>
        ''' Expects Tarif to still be the tariff being left and TIND the one being entered. Stage 0
        ''' works on the stop-service lists and any other stage on the start-service lists. In each
        ''' case, services already handled for Parent are disabled first, then unhandled services
        ''' are enabled.
        ''' </summary>
        Friend Sub StartAutomatization2(ByVal TIND As TarifInfo, ByVal Stage As Integer, Optional ByVal NoWaitCash As Boolean = False)
            Try
                If Stage = 0 Then
                    For Each rr In Tarif.ClientStopServicesListGUIDs2
                        Dim csh = FindServiceHandlerFromGUID(Parent, rr)
                        If IsNothing(csh) = False Then
                            Dim cs = FindServiceIndexFromGUID(rr)
                            If IsNothing(cs) = False Then ProcessServiceDisable(cs, Parent, False, True, InitiatorType.Auto, 0, False, False, NoWaitCash, False)
                        End If
                    Next
                    ' Only services with no handler on Parent are enabled. Inside this branch
                    ' Stage is 0, so the services enabled are those with BlockWithClient False.
                    For Each rr In TIND.ClientStopServicesListGUIDs
                        Dim csh = FindServiceHandlerFromGUID(Parent, rr)
                        If IsNothing(csh) Then
                            Dim cs = FindServiceIndexFromGUID(rr)
                            If IsNothing(cs) = False Then
                                If cs.BlockWithClient = False And Stage = 0 Then
                                    ProcessServiceEnable(cs, Parent, False, True, InitiatorType.Auto, 0, False, 0, NoWaitCash, 0, Nothing)
                                ElseIf cs.BlockWithClient = True And Stage = 1 Then
                                    ProcessServiceEnable(cs, Parent, False, True, InitiatorType.Auto, 0, True, 0, NoWaitCash, 0, Nothing)
                                End If
                            End If
                        End If
                    Next
                Else
                    For Each rr In Tarif.ClientStartServicesListGUIDs2
                        Dim csh = FindServiceHandlerFromGUID(Parent, rr)
                        If IsNothing(csh) = False Then
                            Dim cs = FindServiceIndexFromGUID(rr)
                            If IsNothing(cs) = False Then ProcessServiceDisable(cs, Parent, False, True, InitiatorType.Auto, 0, False, False, NoWaitCash, False)
                        End If
                    Next
                    ' Here Stage is not 0, so only services with BlockWithClient True are enabled,
                    ' and only when Stage is 1. They are enabled with the seventh argument True.
                    ' For example, Stage 2 still disables services but enables none.
                    For Each rr In TIND.ClientStartServicesListGUIDs
                        Dim csh = FindServiceHandlerFromGUID(Parent, rr)
                        If IsNothing(csh) Then
                            Dim cs = FindServiceIndexFromGUID(rr)
                            If IsNothing(cs) = False Then
                                If cs.BlockWithClient = False And Stage = 0 Then
                                    ProcessServiceEnable(cs, Parent, False, True, InitiatorType.Auto, 0, False, 0, NoWaitCash, 0, Nothing)
                                ElseIf cs.BlockWithClient = True And Stage = 1 Then
                                    ProcessServiceEnable(cs, Parent, False, True, InitiatorType.Auto, 0, True, 0, NoWaitCash, 0, Nothing)
                                End If
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Stage 0 runs the full leave-and-enter sequence for telnet, scripts, timestamps and
        ''' services. Any other stage reaches only the final enter-list loop. TIND may be Nothing,
        ''' in which case only the leaving side runs.
        ''' </summary>
        Friend Sub StartAutomatization(ByVal TIND As TarifInfo, ByVal Stage As Integer, Optional ByVal NoWaitCash As Boolean = False)
            Try
                If Stage = 0 Then
                    ' Queues the off-commands of the tariff being left, using the same
                    ' per-connection or all-connections routing as SetGroup.
                    If Tarif.TelnetOffCommands.Length > 1 And Tarif.UseTelnet Then
                        If Tarif.TelnetConnection <> 77777777777 Then
                            Dim ind = FindTelnetIndexFromGUID(Tarif.TelnetConnection)
                            If ind > -1 Then MyParams.MyTelnetConnections(ind).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, Tarif.TelnetOffCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                        Else
                            For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                MyParams.MyTelnetConnections(i).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, Tarif.TelnetOffCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                            Next
                        End If
                    End If
                    If IsNothing(TIND) = False Then
                        If TIND.TelnetOnCommands.Length > 1 And TIND.UseTelnet Then
                            If TIND.TelnetConnection <> 77777777777 Then
                                Dim ind = FindTelnetIndexFromGUID(TIND.TelnetConnection)
                                If ind > -1 Then MyParams.MyTelnetConnections(ind).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, TIND.TelnetOnCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                            Else
                                For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                    MyParams.MyTelnetConnections(i).TelnetBG.ActionStack.AddRange(Split(ProcessTelnetTags(Parent, TIND.TelnetOnCommands, Nothing, Nothing, Nothing, Nothing, Nothing), vbNewLine))
                                Next
                            End If
                        End If
                    End If

                    If Tarif.LinkedOffScriptGUID > 9999 And Tarif.UseScript Then
                        Dim script As ScriptInfo = FindScriptFromGUID2(Tarif.LinkedOffScriptGUID)
                        If IsNothing(script) = False Then
                            RunScript(script, Parent, ScritStackObjectType.Tarif, Tarif.GUID, False)
                        End If
                    End If

                    If IsNothing(TIND) = False Then
                        ' The on-script of the tariff being entered runs when its linked GUID is
                        ' above 999, UseScript is set and the script is found.
                        If TIND.LinkedOnScriptGUID > 999 And TIND.UseScript Then
                            Dim script As ScriptInfo = FindScriptFromGUID2(TIND.LinkedOnScriptGUID)
                            If IsNothing(script) = False Then
                                RunScript(script, Parent, ScritStackObjectType.Tarif, TIND.GUID, False)
                            End If
                        End If
                    End If
                    ' CurrTarifActivated is stamped after telnet and scripts and before any
                    ' service changes.
                    CurrTarifActivated = Now

                    ' RefIPAfterArchive runs when the entered tariff is not archived. Separately,
                    ' when the tariff being left is archived, LastActiveTime2 is set to now and
                    ' StopedDate to Date.MaxValue.
                    If IsNothing(TIND) = False AndAlso TIND.Archive = False Then RefIPAfterArchive()
                    If Tarif.Archive Then
                        Parent.Billing.LastActiveTime2 = Now
                        Parent.Billing.StopedDate = Date.MaxValue
                    End If


                    ' Services on the leave list that have a handler on Parent are disabled
                    ' through that handler's DstService rather than through a GUID lookup.
                    For Each rr In Tarif.LeaveTariffServicesListGUIDs
                        Dim csh = FindServiceHandlerFromGUID(Parent, rr)
                        If IsNothing(csh) = False Then
                            Dim scs = csh.DstService
                            If IsNothing(scs) = False Then ProcessServiceDisable(scs, Parent, False, True, InitiatorType.Auto, 0, False, False, False, NoWaitCash)
                        End If
                    Next

                    If IsNothing(TIND) = False Then
                        ' Services on the entered tariff's second enter list that already have a
                        ' handler are disabled.
                        For Each rd In TIND.EnterTariffServicesListGUIDs2
                            Dim csh = FindServiceHandlerFromGUID(Parent, rd)
                            If IsNothing(csh) = False Then
                                Dim scs = csh.DstService
                                If IsNothing(scs) = False Then ProcessServiceDisable(scs, Parent, False, True, InitiatorType.Auto, 0, False, False, False, NoWaitCash)
                            End If
                        Next
                    End If

                    ' Services on the second leave list that have no handler yet are enabled, with
                    ' TIND passed as the last argument.
                    For Each rg In Tarif.LeaveTariffServicesListGUIDs2
                        Dim csh = FindServiceHandlerFromGUID(Parent, rg)
                        If IsNothing(csh) Then
                            Dim scs = FindServiceIndexFromGUID(rg)
                            If IsNothing(scs) = False Then
                                ProcessServiceEnable(scs, Parent, False, True, InitiatorType.Auto, 0, False, 0, NoWaitCash, 0, TIND)
                            End If
                        End If
                    Next


                End If
                ' Runs for every stage. Stage 0 enables services with BlockWithClient False, and
                ' Stage 1 enables those with BlockWithClient True, passing True as the seventh
                ' argument. Enabling both kinds needs one call with stage 0 and another with stage
                ' 1.
                If IsNothing(TIND) = False Then

                    For Each rd In TIND.EnterTariffServicesListGUIDs
                        Dim csh = FindServiceHandlerFromGUID(Parent, rd)
                        If IsNothing(csh) Then
                            Dim cs = FindServiceIndexFromGUID(rd)
                            If IsNothing(cs) = False Then
                                If cs.BlockWithClient = False And Stage = 0 Then
                                    ProcessServiceEnable(cs, Parent, False, True, InitiatorType.Auto, 0, False, 0, NoWaitCash, 0, TIND)
                                ElseIf cs.BlockWithClient = True And Stage = 1 Then
                                    ProcessServiceEnable(cs, Parent, False, True, InitiatorType.Auto, 0, True, 0, NoWaitCash, 0, TIND)
                                End If
                            End If
                        End If
                    Next
                End If


            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
        ''' <summary>
        ''' Resets the automatically set personal fee when the user's group or tariff changes,
        ''' unless a matching timely-payment discount asks to keep it. When UseTimelyPaymentDiscount
        ''' is off, it goes straight to the reset check.
        ''' </summary>
        Friend Sub CheckDiscountChange(ByVal GUID1 As Long, ByVal GUID2 As Long, ByVal GUID3 As Long)
            Try
                If MyParams.UseTimelyPaymentDiscount Then
                    Dim DFR As TimelyPaymentDiscountInfo = Nothing
                    ' Scans from the last entry down and stops at the first match. If entries 0
                    ' and 1 both match, entry 1's SaveDiscountAtTariffChange decides and entry 0's
                    ' is ignored. A LinkedGUIDs entry equal to 12211221122112 matches whatever the
                    ' three GUIDs are.
                    For i = MyParams.TimelyPaymentDiscounts.Count - 1 To 0 Step -1
                        Dim DF = MyParams.TimelyPaymentDiscounts(i)
                        If DF.LinkedGUIDs.IndexOf(GUID1) > -1 Or DF.LinkedGUIDs.IndexOf(GUID2) > -1 _
                    Or DF.LinkedGUIDs.IndexOf(GUID3) > -1 Or DF.LinkedGUIDs.IndexOf(12211221122112) > -1 Then
                            DFR = DF
                            Exit For
                        End If
                    Next
                    ' With no matching entry, or a match whose SaveDiscountAtTariffChange is
                    ' False, control falls through to the reset.
                    If IsNothing(DFR) = False Then
                        If DFR.SaveDiscountAtTariffChange = True Then
                            Exit Sub
                        End If
                    End If
                End If
                ' Only a fee marked PersonalFeeAutomaticChanged is reset, to zero with the
                ' algorithm set to AsInTariff. When the flag is False the personal fee is left as
                ' it is.
                If PersonalFeeAutomaticChanged Then
                    PersonalFeeAutomaticChanged = False
                    PersonalFee = 0
                    PersonalFeeAlgoritm = PersonalFeeOrCreditAlgoritmType.AsInTariff
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        End Sub
    End Class
End Class
End Namespace
