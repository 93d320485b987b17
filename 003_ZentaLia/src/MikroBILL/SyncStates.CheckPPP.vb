' Reconciles one PPP secret read from a router with the billing user it belongs to, and builds the
' firewall deny rules for a connection. CheckPPP parses the raw reply and finds the user, either
' by the GUID held in the secret's comment or by name hash. It then compares login, password,
' address, gateway, service, comment, profile, caller-id and enabled state. It does not change the
' router directly: it appends router API command builders to tmpDelayedActions for the caller to
' send later. GetDenyRules joins built-in deny rules with the configured rules linked to a
' connection.
Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' Returns False when the secret cannot be tied to a usable user or IP entry, and True
    ''' otherwise, including after a logged exception. Each queued StringBuilder is one command
    ''' whose last word is followed by vbNullChar. The order of queueing matters: unset commands are
    ''' added before the set command.
    ''' </summary>
    Public Function CheckPPP(RV As String, MyConnection As Settings.Connection, ByRef tmpDelayedActions As List(Of Text.StringBuilder)) As Boolean
        Try
            Dim PPPlocal As MTRI = MTstackF.FindParams(RV, Nothing)

            Dim tmpPPUserID As Integer
            Dim tmpLinked As Boolean
            ' The result is read as a pair: element 0 is an index passed on to the lookups, and
            ' element 1 is the short GUID. A GUID of -1 or lower sends the lookup down the
            ' name-hash branch.
            Dim tmpUserGUIDlong = Core_Base.GetStartIndex(PPPlocal.Comment)
            Dim tmpUserGUID As Long = tmpUserGUIDlong(1)
            Dim tmpMTUIDX As Integer = tmpUserGUIDlong(0)
            Dim tmpGetIP_Index As Integer = -1
            Dim CurrentUser As User = Nothing

            If tmpUserGUID > -1 Then
                CurrentUser = FindIndexCore.FindUSRindexFromShortGUID(tmpUserGUID, tmpMTUIDX, MyConnection, tmpMTUIDX)
            Else
                ' A secret whose comment has no GUID is never kept. If a user matches by name
                ' hash, or the comment carries the marker, the secret is removed. Otherwise False
                ' is returned and the secret is left untouched.
                CurrentUser = FindIndexCore.FindUSRindex2I(PPPlocal.NameIntHash, UsersOnThisTik, MyConnection.GUID, MyConnection.RemoveArchivePPP, tmpMTUIDX, -1, Nothing)
                If IsNothing(CurrentUser) Then
                    If Not PPPlocal.Comment.Contains("(MikroB") Then Return False
                End If
                GoTo RemoveSecret
            End If

            If Not IsNothing(CurrentUser) Then
                Dim TarifName As String = CurrentUser.Billing.PPPprofile

                tmpPPUserID = CurrentUser.Ind
                ' A user with a negative index is treated as unmatched, so no command is queued.
                If tmpPPUserID < 0 Then
                    Return False
                End If

                tmpLinked = CurrentUser.Billing.LinkedToTik3(MyConnection, False)
                ' The user exists but is not linked to this router, so the secret is removed.
                If Not tmpLinked Then GoTo RemoveSecret

                Dim InfoArray As Settings.IP_MAC_Info = Nothing
                ' tmpGetIP_Index decides which credentials are used below. A value of 0 selects
                ' the user's own login and password; any other value selects the IP entry's
                ' additional credential.
                InfoArray = FindIndexCore.FindIPIndex2(CurrentUser, PPPlocal.remote_address2, tmpGetIP_Index)

                If Not IsNothing(InfoArray) Then
                    ' Records this secret's ID on the IP entry, per connection GUID, and flags the
                    ' entry as found.
                    InfoArray.SetPPPUsersID(PPPlocal.ID, MyConnection.GUID)
                    InfoArray.SetFindedPPP(True, MyConnection.GUID)
                Else
                    Return False
                End If

                ' Access counts as enabled if any one source grants it. For example, StatusON
                ' False with weekend access True still gives tmpRealEnabled True, so the secret
                ' stays enabled.
                Dim tmpRealEnabled As Boolean = CurrentUser.Billing.StatusON Or CurrentUser.Billing.CheckAccessInWeekend Or Core_Base.IsFriendlyAccess(CurrentUser)
                Dim pppDisabled = "no"
                Dim disabled As Boolean = False
                Dim AddLimitDown As Boolean = False
                If Not tmpRealEnabled Then
                    pppDisabled = "yes"
                    disabled = True
                End If
                ' This override runs after the status check, so a tariff allowing access while
                ' blocked, or a connection that does not process PPP, always leaves the secret
                ' enabled.
                If CurrentUser.Billing.Tarif.AccessWhenBlocked Or Not MyConnection.ProcessPPP Then
                    pppDisabled = "no"
                    disabled = False
                End If

                ' Users without dial-in have their secret removed through the Else branch.
                If CurrentUser.Autorize.DialIn Then

                    Dim AuthorizeLogin As String = ""
                    Dim AuthorizePass As String = ""

                    If tmpGetIP_Index = 0 Then
                        AuthorizeLogin = CurrentUser.Autorize.Login
                        AuthorizePass = CurrentUser.Autorize.Pass
                    Else
                        AuthorizeLogin = InfoArray.AdditionalCrendential.Login
                        AuthorizePass = InfoArray.AdditionalCrendential.Pass
                    End If

                    Dim gwIP As String = ""
                    If InfoArray.RealIP.Length > 6 Then
                        gwIP = Core_Base.GetGatewayIP(InfoArray)
                    End If


                    Dim Comment = Core_Base.GetComment(CurrentUser, True)

                    Dim writeInfo As Boolean = False
                    Dim saves As Text.StringBuilder

                    ' With no gateway, the secret's local and remote addresses are cleared by
                    ' separate unset commands. These are queued ahead of any set command.
                    If PPPlocal.local_address.Length > 0 And gwIP.Length < 7 Then
                        Dim saves1 As New Text.StringBuilder()
                        saves1.Append(Core_Base.ReturnWithLen("/ppp/secret/unset"))
                        saves1.Append(Core_Base.ReturnWithLen("=.id=" & PPPlocal.ID))
                        saves1.Append(Core_Base.ReturnWithLen("=value-name=local-address") & vbNullChar)
                        tmpDelayedActions.Add(saves1)
                    End If
                    If PPPlocal.remote_address.Length > 0 And gwIP.Length < 7 Then
                        Dim saves1 As New Text.StringBuilder()
                        saves1.Append(Core_Base.ReturnWithLen("/ppp/secret/unset"))
                        saves1.Append(Core_Base.ReturnWithLen("=.id=" & PPPlocal.ID))
                        saves1.Append(Core_Base.ReturnWithLen("=value-name=remote-address") & vbNullChar)
                        tmpDelayedActions.Add(saves1)
                    End If

                    If CurrentUser.Billing.Tarif.Name.Length > -1 Then
                        ' A caller-id left on the secret is cleared when the tariff does not bind
                        ' by caller-id.
                        If (PPPlocal.CallerID.Length > 0) And (CurrentUser.Billing.Tarif.UseCallerID = False) Then
                            Dim saves1 As New Text.StringBuilder()
                            saves1.Append(Core_Base.ReturnWithLen("/ppp/secret/set"))
                            saves1.Append(Core_Base.ReturnWithLen("=.id=" & PPPlocal.ID))
                            saves1.Append(Core_Base.ReturnWithLen("=caller-id=") & vbNullChar)
                            tmpDelayedActions.Add(saves1)
                        End If

                        ' Each mode compares the secret's caller-id with a different source. A
                        ' mismatch sets AddLimitDown, which makes the rewrite at ew2 write the
                        ' caller-id for that mode.
                        If (CurrentUser.Billing.Tarif.UseCallerID) Then
                            'Привязка по порту.
                            If CurrentUser.Billing.Tarif.CallerIDMode = 0 Then
                                ' Mode 0 checks against InfoArray.RealIP, the same value the
                                ' rewrite at 223 writes.
                                If PPPlocal.CallerID = InfoArray.RealIP Then
                                    'Pass
                                Else
                                    AddLimitDown = True
                                    writeInfo = True
                                    GoTo ew2
                                End If
                            End If
                            ' Mode 1 checks against the MAC of the user's first IP_MAC entry.
                            If (CurrentUser.Billing.Tarif.CallerIDMode = 1) Then
                                If (PPPlocal.CallerID = CurrentUser.Autorize.IP_MAC(0).MAC) Then
                                    'Pass
                                Else
                                    AddLimitDown = True
                                    writeInfo = True
                                    GoTo ew2
                                End If
                            End If
                            'Привязка по MAC.
                            If CurrentUser.Billing.Tarif.CallerIDMode = 2 Or CurrentUser.Billing.Tarif.CallerIDMode = 3 Then
                                ' And binds tighter than Or here. The check fires only when one
                                ' side is empty and the other is longer than 6 characters; two
                                ' different non-empty values pass.
                                If String.IsNullOrEmpty(InfoArray.CallerID) And (PPPlocal.CallerID.Length > 6) Or (InfoArray.CallerID.Length > 6) And String.IsNullOrEmpty(PPPlocal.CallerID) Then
                                    AddLimitDown = True
                                    writeInfo = True
                                    GoTo ew2
                                End If
                            End If
                        End If
                    End If
                    ' This fires when the secret's state agrees with tmpRealEnabled. An example:
                    ' the user is enabled, the secret is not disabled, and the activity list is
                    ' {A} on connection B. That case is rewritten, and the rewrite then sets
                    ' disabled=yes for a user that is StatusON when ActivateInAllTiks is off.
                    If MyConnection.ProcessPPP And tmpRealEnabled <> PPPlocal.Disabled Then
                        Dim NeedConnect As New List(Of Long)
                        NeedConnect.AddRange(CurrentUser.ActiveState.LastActivityTiksGUID)

                        If NeedConnect.Count > 0 And NeedConnect.IndexOf(MyConnection.GUID) < 0 Then
                            writeInfo = True
                            GoTo ew2
                        End If
                    End If
                    If MyConnection.ProcessPPP Then
                        ' This fires when the states disagree. A secret left enabled for a blocked
                        ' user on an access-when-blocked tariff is the expected state, so it is
                        ' skipped. Other disagreements are rewritten here only if this connection
                        ' is in the user's activity list.
                        If tmpRealEnabled <> (Not PPPlocal.Disabled) Then
                            If Not PPPlocal.Disabled And CurrentUser.Billing.Tarif.AccessWhenBlocked And Not tmpRealEnabled Then
                            Else
                                Dim NeedConnect As New List(Of Long)
                                NeedConnect.AddRange(CurrentUser.ActiveState.LastActivityTiksGUID)
                                If NeedConnect.IndexOf(MyConnection.GUID) > -1 Then
                                    writeInfo = True
                                    GoTo ew2
                                End If
                            End If
                        End If
                    End If
                    ' From here on, the first differing field sets writeInfo. A secret that
                    ' matches on every field returns True with nothing queued.
                    If AuthorizeLogin <> PPPlocal.Name Then
                        writeInfo = True
                    ElseIf AuthorizePass <> PPPlocal.Pass Then
                        writeInfo = True
                    ElseIf InfoArray.RealIP <> PPPlocal.IP Then
                        writeInfo = True
                    Else
                        If gwIP.Length > 6 Then
                            ' The gateway is compared only when writing it is allowed for this
                            ' controller.
                            If gwIP <> PPPlocal.local_address And CurrentUser.Billing.NoWriteGetway(Back_MT_Controller.Parent) = False Then
                                writeInfo = True
                                GoTo ew2
                            End If
                        End If
                        If CurrentUser.Autorize.DialInName <> PPPlocal.service Then
                            ' Service names shorter than 3 characters are not enforced.
                            If CurrentUser.Autorize.DialInName.Length >= 3 Then
                                writeInfo = True
                                GoTo ew2
                            End If
                        End If
                        If Comment <> PPPlocal.Comment Then
                            ' Comments the secret could not decode are not treated as a
                            ' difference.
                            If Not PPPlocal.CommentEncodeProblem Then
                                writeInfo = True
                                GoTo ew2
                            End If
                        End If
                        If CurrentUser.Billing.PPPprofile.Length > 0 Then
                            ' A profile the router does not list is replaced by "default". This
                            ' prevents writing a profile name the router would reject.
                            If MyConnection.PPPprofiles.IndexOf(CurrentUser.Billing.PPPprofile) < 0 Then TarifName = "default"
                        End If
                        If TarifName <> PPPlocal.PPPprofile Then
                            writeInfo = True
                        ElseIf disabled <> PPPlocal.Disabled Then
                            writeInfo = True
                        Else
                            If CurrentUser.Billing.NoWriteGetway(Back_MT_Controller.Parent) = False Then
                                If String.IsNullOrEmpty(gwIP.Length) And (PPPlocal.local_address.Length > 6) Then
                                    'Всегда не пустой.
                                    'оставляем локальный адрес без привязки
                                    GoTo Jamp2
                                End If
                            End If
                            Return True
                        End If
                    End If
' No set command is queued when there is no gateway and the secret holds a local address longer
' than 6 characters. The unset queued earlier already clears that address.
ew2:
                    If String.IsNullOrEmpty(gwIP) And PPPlocal.local_address.Length > 6 Then
                        'local-address скрываем - адреса нет
                    Else
                        saves = New Text.StringBuilder()
                        saves.Append(Core_Base.ReturnWithLen("/ppp/secret/set"))
                        saves.Append(Core_Base.ReturnWithLen("=.id=" & PPPlocal.ID))
                        ' The name is sent only when it changed, but password, profile and comment
                        ' are always written.
                        If AuthorizeLogin <> PPPlocal.Name Then
                            saves.Append(Core_Base.ReturnWithLen("=name=" & AuthorizeLogin))
                        End If
                        saves.Append(Core_Base.ReturnWithLen("=password=" & AuthorizePass))
                        saves.Append(Core_Base.ReturnWithLen("=profile=" & TarifName))
                        ' The caller-id source follows the tariff mode: RealIP for mode 0, the
                        ' entry's MAC for mode 1, and the entry's stored caller-id for modes 2 and
                        ' 3.
                        If AddLimitDown Then
                            If CurrentUser.Billing.Tarif.CallerIDMode = 0 Then
                                saves.Append(Core_Base.ReturnWithLen("=caller-id=" & InfoArray.RealIP))
                            ElseIf CurrentUser.Billing.Tarif.CallerIDMode = 1 Then
                                saves.Append(Core_Base.ReturnWithLen("=caller-id=" & InfoArray.MAC))
                            ElseIf CurrentUser.Billing.Tarif.CallerIDMode = 2 Or CurrentUser.Billing.Tarif.CallerIDMode = 3 Then
                                saves.Append(Core_Base.ReturnWithLen("=caller-id=" & InfoArray.CallerID))
                            End If
                        End If
                        saves.Append(Core_Base.ReturnWithLen("=comment=" & Comment))
                        ' local-address is written only when gateway writing is allowed and a
                        ' gateway was computed.
                        If CurrentUser.Billing.NoWriteGetway(Back_MT_Controller.Parent) = False Then
                            If gwIP.Length > 0 Then
                                saves.Append(Core_Base.ReturnWithLen("=local-address=" & gwIP))
                            End If
                        End If
                        If InfoArray.RealIP.Length > 0 Then
                            saves.Append(Core_Base.ReturnWithLen("=remote-address=" & InfoArray.RealIP))
                        End If
                        If CurrentUser.Autorize.DialInName.Length > 0 Then
                            saves.Append(Core_Base.ReturnWithLen("=service=" & CurrentUser.Autorize.DialInName))
                        End If

                        If MyConnection.ProcessPPP Then
                            ' An active user is disabled on this router when activity was last
                            ' seen only on other routers, unless ActivateInAllTiks is set. An
                            ' empty activity list leaves pppDisabled unchanged.
                            If CurrentUser.Billing.StatusON And Not Core_Base.MyParams.ActivateInAllTiks Then
                                Dim NeedConnect As New List(Of Long)
                                NeedConnect.AddRange(CurrentUser.ActiveState.LastActivityTiksGUID)

                                If NeedConnect.Count > 0 And NeedConnect.IndexOf(MyConnection.GUID) < 0 Then
                                    pppDisabled = "yes"
                                End If
                            End If
                            ' The vbNullChar after the last word ends the command.
                            saves.Append(Core_Base.ReturnWithLen("=disabled=" & pppDisabled) & vbNullChar)
                        Else
                            ' Connections that do not process PPP always get the secret enabled.
                            saves.Append(Core_Base.ReturnWithLen("=disabled=no") & vbNullChar)
                        End If

                        tmpDelayedActions.Add(saves)

                    End If
Jamp2:
                    If String.IsNullOrEmpty(gwIP.Length) Then
                        If PPPlocal.remote_address.Length > 6 Then

                            saves = New Text.StringBuilder()
                            saves.Append(Core_Base.ReturnWithLen("/ppp/secret/unset"))
                            saves.Append(Core_Base.ReturnWithLen("=.id=" & PPPlocal.ID))
                            saves.Append(Core_Base.ReturnWithLen("=value-name=remote-address") & vbNullChar)
                            tmpDelayedActions.Add(saves)
                        End If
                    End If
                Else
                    ' Dial-in is off, so the secret is removed.
                    GoTo RemoveSecret
                End If
            Else
                ' The GUID lookup found no user, so only secrets whose comment carries one of
                ' these markers are removed. Other secrets are left alone and the function returns
                ' True.
                If PPPlocal.Comment.Contains("(MikroBill)") Or PPPlocal.Comment.Contains("MikroBILL_") Then
' Jumps to this label from the branches above remove the secret without the comment check.
RemoveSecret:
                    RemovePPP(PPPlocal.ID, MyConnection, tmpDelayedActions)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, and execution falls through to Return True.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Exceptions from DoFWFilters are logged, not rethrown.
    ''' </summary>
    Protected Friend Sub CREATE_DENY(MyTik As MikroTik, MyConnection As Settings.Connection)
        Try
            Dim filterBuilder As New List(Of String)()

            DoFWFilters(filterBuilder, MyTik, MyConnection)
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' The result lists the two built-in drop rules first, then an optional third built-in rule,
    ''' then each configured deny rule that is enabled, linked to this connection's GUID and has
    ''' AllowAction set. For example, with three configured rules of which one meets all three tests
    ''' and WebCapNew off, four rules are returned.
    ''' </summary>
    Public Function GetDenyRules(MyConnection As Settings.Connection) As List(Of Settings.DenyListInfo)
        Dim Result As New List(Of Settings.DenyListInfo)


        ' Both built-in rules use the same list name in swapped positions, with interface and
        ' source-IP targets exchanged, and both are linked only to this connection.
        Dim tmpListInfo As New Settings.DenyListInfo("MikroBill_All_Drop", Settings.DenyListInfo.TargetType.InterFace, "", Settings.DenyListInfo.TargetType.SourceIP, False, True, "", "", 77777667777L, 0, New List(Of Long) From {MyConnection.GUID}, "", 0, True)

        Dim tmpListInfo2 As New Settings.DenyListInfo("", Settings.DenyListInfo.TargetType.SourceIP, "MikroBill_All_Drop", Settings.DenyListInfo.TargetType.InterFace, False, True, "", "", 77777227777L, 0, New List(Of Long) From {MyConnection.GUID}, "", 0, True)

        ' tmpListInfo2 is added before tmpListInfo, the reverse of the parameterless overload.
        Result.AddRange({tmpListInfo2, tmpListInfo}) 'Denied IP Allow on AllMac
        If Not Core_Base.MyParams.WebCapNew Then
            ' This rule targets destination IP against destination MAC and is built only when
            ' WebCapNew is off.
            Dim tmpListInfo3 As New Settings.DenyListInfo("MikroBill_OFF_Users", Settings.DenyListInfo.TargetType.DestinationIP, "", Settings.DenyListInfo.TargetType.DestinationMac, False, True, "", CStr(443), 77777997777L, 6, New List(Of Long) From {MyConnection.GUID}, "", 1, True)
            Result.Add(tmpListInfo3)
        End If


        For i = 0 To Core_Base.MyParams.DenyList.Count - 1
            ' A rule must pass all three tests; disabled or unlinked rules are skipped without
            ' error.
            If Core_Base.MyParams.DenyList(i).LinkedToTik.IndexOf(MyConnection.GUID) >= 0 And Core_Base.MyParams.DenyList(i).Enabled Then
                If Core_Base.MyParams.DenyList(i).AllowAction Then Result.Add(Core_Base.MyParams.DenyList(i))
            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Builds the same built-in rules for the GUID of Back_MT_Controller.Parent.MyConnection, but
    ''' puts the optional third rule first. Configured deny rules are not added.
    ''' </summary>
    Public Function GetDenyRules() As List(Of Settings.DenyListInfo)
        Dim Result As New List(Of Settings.DenyListInfo)
        Dim tmpListInfo As New Settings.DenyListInfo("MikroBill_All_Drop", Settings.DenyListInfo.TargetType.InterFace, "", Settings.DenyListInfo.TargetType.SourceIP, False, True, "", "", 77777667777L, 0, New List(Of Long) From {Back_MT_Controller.Parent.MyConnection.GUID}, "", 0, True)
        Dim tmpListInfo2 As New Settings.DenyListInfo("", Settings.DenyListInfo.TargetType.SourceIP, "MikroBill_All_Drop", Settings.DenyListInfo.TargetType.InterFace, False, True, "", "", 77777227777L, 0, New List(Of Long) From {Back_MT_Controller.Parent.MyConnection.GUID}, "", 0, True)

        If Not Core_Base.MyParams.WebCapNew Then
            Dim tmpListInfo3 As New Settings.DenyListInfo("MikroBill_OFF_Users", Settings.DenyListInfo.TargetType.DestinationIP, "", Settings.DenyListInfo.TargetType.DestinationMac, False, True, "", CStr(443), 77777997777L, 6, New List(Of Long) From {Back_MT_Controller.Parent.MyConnection.GUID}, "", 1, True)
            Result.Add(tmpListInfo3)
        End If
        Result.AddRange({tmpListInfo, tmpListInfo2})

        Return Result

    End Function


End Class

End Namespace
