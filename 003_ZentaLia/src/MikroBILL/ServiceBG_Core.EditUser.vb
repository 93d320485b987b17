' Applies a client-edit command from a connected terminal to the stored user record, then replies
' to the terminal with a WAITER or WAITER_BAD message keyed by the request id in MyCommand(1). The
' edited user comes either from a user parked on the terminal's GlobalCurUsr under the same id or
' from XML in the command. The live user is found by ShortGUID, and its billing, limits, personal
' info and IP/MAC entries are merged from the incoming copy. The merge runs only when the cashier
' has permission. After the merge, RADIUS and other external records, the database, stock links
' and trigger actions are refreshed. API-engine terminals instead take a short positional argument
' list that sets name, login, password, IP and MAC directly after duplicate checks.
Imports System.Text
Imports MikroTikService

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Command layout as read here: element 1 is the request id echoed in every reply. Element 2 is
    ''' either the user XML or a short flag ("0"/"1") followed by the XML in element 3. Element 4 is
    ''' an optional "1" flag that copies personal billing values. Replies go through SBG.Send. Every
    ''' exception, including an index past the end of MyCommand or a failed CLng/CDbl conversion,
    ''' ends in the Catch, which reports it as WAITER_BAD.
    ''' </summary>
    Friend Sub Service_EDIT_USER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' A command with only a name and no request id gets no reply at all.
            If MyCommand.Length > 1 Then
                ' When CheckWaiter returns False the terminal is still sent the WAITER reply for
                ' this id, but no edit is performed.
                If CheckWaiter(MyCommand(1), CIND) = False Then
                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                    Exit Sub
                End If
                Dim d1 As Date = Now

                Dim OldUsrToChange As User = Nothing
                ' A user parked on the terminal under the same request id is used instead of
                ' parsing XML. The slot is cleared first so the same parked object cannot be taken
                ' twice, and GoTo 1 skips the XML step.
                If IsNothing(ConnectedTerminal.GlobalCurUsr.Usr) = False Then
                    If ConnectedTerminal.GlobalCurUsr.WaiterGUID = CLng(MyCommand(1)) Then
                        OldUsrToChange = ConnectedTerminal.GlobalCurUsr.Usr
                        ConnectedTerminal.GlobalCurUsr.WaiterGUID = 0
                        ConnectedTerminal.GlobalCurUsr.Usr = Nothing
                        GoTo 1
                    End If
                End If
                ' A payload shorter than 10 characters is taken to be the flag ("0" or "1"), so
                ' the XML is read from the next element. For example, {"EDIT_USER", "42", "0",
                ' "<xml...>"} parses MyCommand(3).
                Dim XMLData As String = MyCommand(2)
                If XMLData.Length < 10 Then
                    XMLData = MyCommand(3)
                End If
                OldUsrToChange = SLC2.GetUserFromXML(XMLData, True)
1:
                ' Snapshot of the incoming user's field list, taken before PersonalInfo objects
                ' are swapped. The stock refresh near the end uses it to also cover stock items
                ' that were on the incoming copy.
                Dim PrevFndFields As New List(Of User.PersonalInfo2.FieldsAndValues)
                If IsNothing(OldUsrToChange) = False Then

                    Dim TUser As User = Nothing
                    PrevFndFields.AddRange(OldUsrToChange.PersonalInfo.Fields)
                    ' The incoming object's Ind is passed along with its ShortGUID to the lookup.
                    ' If no stored user is found, the method ends without any reply.
                    Dim i As Integer = OldUsrToChange.Ind
                    TUser = FindIndexCore.FindUSRindexFromShortGUID(OldUsrToChange.Autorize.ShortGUID, , , i)
                    If IsNothing(TUser) = False Then
                        ' PrevUser is a clone of the stored user before any change. The RADIUS and
                        ' DPI cleanup below needs the old login, IPs and tariff, which TUser no
                        ' longer has once the merge runs.
                        Dim PrevUser As User = TUser.Clone
                        ' NoWaitCash stays True for the whole merge. It is set back to False only
                        ' at the end of the non-API path.
                        TUser.Billing.NoWaitCash = True
                        OldUsrToChange.Autorize.ShortGUID2 = TUser.Autorize.ShortGUID2
                        If IsNothing(CIND) = False Then
                            ' Editing needs EditClient, and a locked client can be edited only
                            ' with Administration as well. A failed check replies only to
                            ' API-engine terminals; a Nothing CIND gets no reply.
                            If CIND.CheckPermission(CashierPermission.EditClient) And
                               (CIND.CheckPermission(CashierPermission.Administration) Or Not TUser.Billing.Locked) Then

                                With TUser
                                    ' Ordinary terminals take the full merge from the incoming
                                    ' copy. API-engine terminals take the positional Else branch
                                    ' further down.
                                    If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        ' The cashier is recorded as tariff-change initiator only
                                        ' when the tariff GUID actually differs, before SetTarif
                                        ' applies the incoming tariff by name.
                                        If .Billing.Tarif.GUID <> OldUsrToChange.Billing.Tarif.GUID Then
                                            .Billing.ChangeTariffInitiator = CIND.GUID
                                        End If
                                        TUser.LastRefDate = Now
                                        ' These two values travel the other way: the incoming copy
                                        ' takes the stored ones, so later code reading
                                        ' OldUsrToChange, such as the RADIUS insert, sees the
                                        ' unchanged scheduling and no-money block state.
                                        OldUsrToChange.Billing.ScheduledPaying = .Billing.ScheduledPaying
                                        OldUsrToChange.Billing._BlockedWithNoMoney = .Billing._BlockedWithNoMoney
                                        .Billing.CreationDate = OldUsrToChange.Billing.CreationDate
                                        .Billing.BurstProz = OldUsrToChange.Billing.BurstProz
                                        .Billing.BurstTime = OldUsrToChange.Billing.BurstTime
                                        .Billing.SetTarif(OldUsrToChange.Billing.Tarif.Name, False, False, , , False, False, , , True, True)
                                        .Billing.SetGroup(OldUsrToChange.Billing.Group.Name, False, False, True)
                                        .Billing.MasterGUID = OldUsrToChange.Billing.MasterGUID
                                        .Billing.NextTarif = OldUsrToChange.Billing.NextTarif
                                        ' With a fourth-element flag of 1, the personal fee,
                                        ' credit and guaranteed-speed settings are copied;
                                        ' otherwise the stored ones stay. CDbl here raises on a
                                        ' non-numeric flag, which goes to the Catch.
                                        If MyCommand.Length > 4 Then
                                            If CDbl(MyCommand(4)) = 1 Then
                                                .Billing.PersonalFee = OldUsrToChange.Billing.PersonalFee
                                                .Billing.PersonalFeeAlgoritm = OldUsrToChange.Billing.PersonalFeeAlgoritm
                                                .Billing.PersonalCredit = OldUsrToChange.Billing.PersonalCredit
                                                .Billing.PersonalCreditAlgoritm = OldUsrToChange.Billing.PersonalCreditAlgoritm
                                                .Billing.PersonalGuarantieedSpeed = OldUsrToChange.Billing.PersonalGuarantieedSpeed
                                                .Billing.PersonalGuarantieedType = OldUsrToChange.Billing.PersonalGuarantieedType

                                                .Billing.SendToTelegram = OldUsrToChange.Billing.SendToTelegram

                                            End If
                                        End If
                                        .Billing.Priority = OldUsrToChange.Billing.Priority
                                        .Billing.TimeBilling = OldUsrToChange.Billing.TimeBilling
                                        .Billing.UsePersonalGuarantieedSpeed = OldUsrToChange.Billing.UsePersonalGuarantieedSpeed
                                        .Billing.UsePersonalSpeed = OldUsrToChange.Billing.UsePersonalSpeed
                                        .Billing.UseTimeBilling = OldUsrToChange.Billing.UseTimeBilling
                                        .Billing.TopRx = OldUsrToChange.Billing.TopRx
                                        .Billing.TopTx = OldUsrToChange.Billing.TopTx

                                        .Billing.WAN_Interface = OldUsrToChange.Billing.WAN_Interface

                                        .Billing.NoBalanceThisUser = OldUsrToChange.Billing.NoBalanceThisUser

                                        ' LastMoneyAccountChanger is set only when the account
                                        ' really changes, so re-saving with the same account
                                        ' leaves the previous changer in place.
                                        If .Billing.MoneyAccount <> OldUsrToChange.Billing.MoneyAccount Then
                                            TUser.Billing.LastMoneyAccountChanger = CIND.GUID
                                            .Billing.MoneyAccount = OldUsrToChange.Billing.MoneyAccount
                                        End If
                                        ' Same flag as above compared as text. It additionally
                                        ' carries next-tariff date, last cash add and the external
                                        ' TV service user ids from the incoming copy.
                                        If MyCommand.Length > 4 Then
                                            If MyCommand(4) = "1" Then
                                                .Billing.TopRx = OldUsrToChange.Billing.TopRx
                                                .Billing.TopTx = OldUsrToChange.Billing.TopTx
                                                .Billing.LastCashAdd = OldUsrToChange.Billing.LastCashAdd
                                                .Billing.NextTarif = OldUsrToChange.Billing.NextTarif
                                                .Billing.NextTarifChangeDate = OldUsrToChange.Billing.NextTarifChangeDate
                                                .Billing.CreationDate = OldUsrToChange.Billing.CreationDate
                                                .Billing.PersonalFee = OldUsrToChange.Billing.PersonalFee
                                                .Billing.PersonalCredit = OldUsrToChange.Billing.PersonalCredit
                                                .Billing.SmotreshkaUserID = OldUsrToChange.Billing.SmotreshkaUserID
                                                .Billing.TV24hUserID = OldUsrToChange.Billing.TV24hUserID

                                                .Billing.OmegaTVUserID = OldUsrToChange.Billing.OmegaTVUserID
                                                .Billing.TrinitY_UserID = OldUsrToChange.Billing.TrinitY_UserID
                                                .Billing.Sweet_UserID = OldUsrToChange.Billing.Sweet_UserID
                                                .Billing.ProstoTV_UserID = OldUsrToChange.Billing.ProstoTV_UserID

                                            End If
                                        End If

                                        ' The incoming day limits replace the stored ones, but the
                                        ' running counters come back from the stored object held
                                        ' in DayLimTR. These are the money spent today, day start,
                                        ' active flag and bonus traffic, so an edit cannot reset
                                        ' today's consumption.
                                        Dim DayLimTR As User.DayLimits = .DayTrafLimits
                                        .DayTrafLimits = OldUsrToChange.DayTrafLimits
                                        .DayTrafLimits.CurDayFeeMoney = DayLimTR.CurDayFeeMoney
                                        .DayTrafLimits.CurDayMoney = DayLimTR.CurDayMoney
                                        .DayTrafLimits.CurDayStart = DayLimTR.CurDayStart
                                        .DayTrafLimits.TrafLimActive = DayLimTR.TrafLimActive
                                        .DayTrafLimits.BonusDayTrafRx = DayLimTR.BonusDayTrafRx
                                        .DayTrafLimits.BonusDayTrafTx = DayLimTR.BonusDayTrafTx

                                        ' Month limits are merged the same way: the limit settings
                                        ' come from the incoming copy, while month start, active
                                        ' flag and bonus traffic stay as they were.
                                        Dim MonLimTR As User.MonthLimits = .MonthTrafLimits
                                        .MonthTrafLimits = OldUsrToChange.MonthTrafLimits
                                        .MonthTrafLimits.CurMonthStart = MonLimTR.CurMonthStart
                                        .MonthTrafLimits.TrafLimActive = MonLimTR.TrafLimActive
                                        .MonthTrafLimits.BonusMonthTrafRx = MonLimTR.BonusMonthTrafRx
                                        .MonthTrafLimits.BonusMonthTrafTx = MonLimTR.BonusMonthTrafTx

                                        ' A changed address clears the cached coordinates.
                                        ' GetAddressFromComponents runs later for this user.
                                        If OldUsrToChange.PersonalInfo.Address <> .PersonalInfo.Address Then
                                            TUser.Billing.AdrCoords = ""
                                        End If
                                        ' Must run before PersonalInfo is replaced below. At this
                                        ' point .PersonalInfo is still the stored object, so the
                                        ' call receives the old phone first and the new one
                                        ' second.
                                        If OldUsrToChange.PersonalInfo.MobileTel <> .PersonalInfo.MobileTel Then
                                            TUser.PersonalInfo.UpdateWinkWhetTelChanged(.PersonalInfo.MobileTel, OldUsrToChange.PersonalInfo.MobileTel)
                                            TUser.PersonalInfo.UpdateTelegramTel()
                                        End If

                                        ' FgsBackup keeps the stored field list, because the next
                                        ' two lines replace PersonalInfo and its Fields with the
                                        ' incoming ones.
                                        Dim FgsBackup As List(Of User.PersonalInfo2.FieldsAndValues) = .PersonalInfo.Fields

                                        .PersonalInfo = OldUsrToChange.PersonalInfo
                                        .PersonalInfo.Fields = OldUsrToChange.PersonalInfo.Fields

                                        Dim WithoutFields As Boolean = False
                                        ' In the flagged form, flag "0" restores the stored
                                        ' fields, so only the other personal data is edited. Any
                                        ' other flag value sets WithoutFields, which later skips
                                        ' UpdateUserInDB and the last_users insert.
                                        If MyCommand.Length > 3 Then
                                            If MyCommand(2) = "0" Then
                                                TUser.PersonalInfo.Fields = FgsBackup
                                            Else
                                                WithoutFields = True
                                            End If
                                        End If

                                        ' The incoming ActiveState takes the stored speed-limit
                                        ' and hotspot indices, so the entries it refers to on the
                                        ' router side are kept.
                                        OldUsrToChange.ActiveState.SpdLimIndexAndID = .ActiveState.SpdLimIndexAndID
                                        OldUsrToChange.ActiveState.HotSpotUserIndexAndID = .ActiveState.HotSpotUserIndexAndID

                                        ' Sub-objects taken from the incoming copy are re-parented
                                        ' to TUser, since they end up attached to the live user
                                        ' (PersonalInfo here, Autorize further down).
                                        .PersonalInfo.Parent = TUser
                                        OldUsrToChange.Autorize.Parent = TUser
                                        OldUsrToChange.ActiveState.Parent = TUser
                                        OldUsrToChange.Billing.Parent = TUser

                                        OldUsrToChange.ActiveState._LastActivityTiksGUID = TUser.ActiveState._LastActivityTiksGUID

                                        Dim PoolPPPOEs_GUID As New List(Of Long)
                                        Dim PoolPPPOEs_Tik As New List(Of Long)
                                        ' Builds two parallel lists from the global field
                                        ' definitions: the GUID of every IP_Address field and its
                                        ' ParentArray(0). The second list is passed to SetPool
                                        ' alongside each field value.
                                        For x = Core_Base.MyParams.FieldsList.Count - 1 To 0 Step -1 ' Наполняем буфер
                                            With Core_Base.MyParams.FieldsList(x)
                                                If .FieldType = FieldTypeInfo.IP_Address Then
                                                    PoolPPPOEs_GUID.Add(.GUID)
                                                    PoolPPPOEs_Tik.Add(.ParentArray(0))
                                                End If
                                            End With
                                        Next

                                        ' SetPool is called with False for each non-empty IP field
                                        ' value now on TUser, then with True for each one on the
                                        ' incoming copy. A value present in both lists therefore
                                        ' receives the True call last.
                                        For x = TUser.PersonalInfo.Fields.Count - 1 To 0 Step -1 ' Снимаем с пула то что есть у нас
                                            With TUser.PersonalInfo.Fields(x)
                                                Dim SelIDIndex As Integer = PoolPPPOEs_GUID.IndexOf(.FieldGUID)
                                                If SelIDIndex > -1 Then
                                                    If .FieldValue.ToString.Length > 0 Then SetPool(.FieldValue, False, PoolPPPOEs_Tik(SelIDIndex))
                                                End If
                                            End With
                                        Next
                                        For x = OldUsrToChange.PersonalInfo.Fields.Count - 1 To 0 Step -1 ' Запрещаем то что пришло
                                            With OldUsrToChange.PersonalInfo.Fields(x)
                                                Dim SelIDIndex As Integer = PoolPPPOEs_GUID.IndexOf(.FieldGUID)
                                                If SelIDIndex > -1 Then
                                                    If .FieldValue.ToString.Length > 0 Then SetPool(.FieldValue, True, PoolPPPOEs_Tik(SelIDIndex))
                                                End If
                                            End With
                                        Next


                                        ' The Locked flag is taken from the edit only for cashiers
                                        ' with Administration. Others keep the stored value,
                                        ' matching the permission check above.
                                        If CIND.CheckPermission(CashierPermission.Administration) Then
                                            TUser.Billing.Locked = OldUsrToChange.Billing.Locked
                                        End If

                                        TUser.LastRefDate = Now
                                        Dim NewAutorizeChanged As Boolean = False
                                        Dim InterfaceIDChanged As Boolean = False

                                        ' One flag per incoming entry and one per stored entry
                                        ' mark which IP/MAC records matched by GUID. With zero
                                        ' entries, Dim x(-1) gives an empty array and the later
                                        ' loops do nothing.
                                        Dim IP_MAC_NewFound(OldUsrToChange.Autorize.IP_MAC.Count - 1) As Boolean
                                        Dim IP_MAC_OldFound(TUser.Autorize.IP_MAC.Count - 1) As Boolean
                                        For a = 0 To OldUsrToChange.Autorize.IP_MAC.Count - 1
                                            For b = 0 To .Autorize.IP_MAC.Count - 1
                                                With .Autorize.IP_MAC(b)
                                                    ' Incoming entry a is matched to the first stored
                                                    ' entry b with the same GUID. Only matched pairs are
                                                    ' updated in place; unmatched ones are added or
                                                    ' removed after the loops.
                                                    If .GUID = OldUsrToChange.Autorize.IP_MAC(a).GUID Then
                                                        IP_MAC_NewFound(a) = True
                                                        IP_MAC_OldFound(b) = True

                                                        .Comment = OldUsrToChange.Autorize.IP_MAC(a).Comment
                                                        .IsWhiteIP = OldUsrToChange.Autorize.IP_MAC(a).IsWhiteIP

                                                        ' IPs are compared by their integer form first. When
                                                        ' those are equal but either side is a range, the
                                                        ' trimmed text is compared, and the incoming text is
                                                        ' adopted only if IsCorrectIP holds.
                                                        If OldUsrToChange.Autorize.IP_MAC(a).IP_INT <> .IP_INT Then
                                                            .IP = OldUsrToChange.Autorize.IP_MAC(a).IP
                                                            NewAutorizeChanged = True
                                                        Else
                                                            If OldUsrToChange.Autorize.IP_MAC(a).IsRangeIP = True Or .IsRangeIP = True Then
                                                                If OldUsrToChange.Autorize.IP_MAC(a).IP.Trim <> .IP.Trim Then
                                                                    If OldUsrToChange.Autorize.IP_MAC(a).IsCorrectIP Then
                                                                        .IP = OldUsrToChange.Autorize.IP_MAC(a).IP
                                                                        NewAutorizeChanged = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        ' ChangeMACmakeAction is raised before the MAC is
                                                        ' assigned, so the MAC setter runs with it already
                                                        ' set.
                                                        If OldUsrToChange.Autorize.IP_MAC(a).MAC_INT <> .MAC_INT Then
                                                            .ChangeMACmakeAction = True
                                                            .MAC = OldUsrToChange.Autorize.IP_MAC(a).MAC
                                                            NewAutorizeChanged = True
                                                        End If

                                                        If OldUsrToChange.Autorize.IP_MAC(a).CallerID <> .CallerID Then
                                                            .CallerID = OldUsrToChange.Autorize.IP_MAC(a).CallerID
                                                            NewAutorizeChanged = True
                                                        End If

                                                        ' The dial-in checks sit inside the match, so when
                                                        ' no incoming entry matches any stored entry,
                                                        ' dial-in, login and password differences set no
                                                        ' flag here.
                                                        If OldUsrToChange.Autorize.DialIn <> TUser.Autorize.DialIn Or OldUsrToChange.Autorize.DialInName <> TUser.Autorize.DialInName Then
                                                            NewAutorizeChanged = True
                                                        End If

                                                        Dim ChNewAssignParams As Boolean = False
                                                        ' Extra credentials are compared only for entries
                                                        ' after the first (a > 0). NoAction is set during
                                                        ' the assignment and cleared afterwards.
                                                        If a > 0 Then
                                                            If OldUsrToChange.Autorize.IP_MAC(a).AdditionalCrendential.Login <> .AdditionalCrendential.Login Then
                                                                .AdditionalCrendential.NoAction = True
                                                                .AdditionalCrendential.Login = OldUsrToChange.Autorize.IP_MAC(a).AdditionalCrendential.Login
                                                                ChNewAssignParams = True
                                                                NewAutorizeChanged = True
                                                            End If
                                                        End If

                                                        If a > 0 Then
                                                            If OldUsrToChange.Autorize.IP_MAC(a).AdditionalCrendential.Pass <> .AdditionalCrendential.Pass Then
                                                                .AdditionalCrendential.NoAction = True
                                                                .AdditionalCrendential.Pass = OldUsrToChange.Autorize.IP_MAC(a).AdditionalCrendential.Pass
                                                                ChNewAssignParams = True
                                                                NewAutorizeChanged = True
                                                            End If
                                                        End If


                                                        .AdditionalCrendential.NoAction = False

                                                        ' The main login and password are compared on every
                                                        ' matched pair. Because the first comparison already
                                                        ' copies the values, only the first matched pair can
                                                        ' see a difference and set the flags.
                                                        If OldUsrToChange.Autorize.Login <> TUser.Autorize.Login Then
                                                            TUser.Autorize.NoAction = True
                                                            TUser.Autorize.Login = OldUsrToChange.Autorize.Login
                                                            ChNewAssignParams = True
                                                            NewAutorizeChanged = True
                                                        End If

                                                        If OldUsrToChange.Autorize.Pass <> TUser.Autorize.Pass Then
                                                            TUser.Autorize.NoAction = True
                                                            TUser.Autorize.Pass = OldUsrToChange.Autorize.Pass
                                                            ChNewAssignParams = True
                                                            NewAutorizeChanged = True
                                                        End If

                                                        TUser.Autorize.NoAction = False

                                                        If OldUsrToChange.Autorize.DialInName <> TUser.Autorize.DialInName Or
                                                       OldUsrToChange.Autorize.DialIn <> TUser.Autorize.DialIn Then
                                                            ChNewAssignParams = True
                                                        End If

                                                        ' The entry's credentials are refreshed when the
                                                        ' interface name changed or any credential or
                                                        ' dial-in value changed. The interface record id is
                                                        ' then updated once after the loops.
                                                        If OldUsrToChange.Autorize.InterfaseName <> TUser.Autorize.InterfaseName Or ChNewAssignParams Then

                                                            .RefreshCrendentials()
                                                            InterfaceIDChanged = True
                                                        Else
                                                        End If

                                                        ' Stops scanning stored entries once a GUID match is
                                                        ' found, so each incoming entry updates at most one
                                                        ' stored entry.
                                                        Exit For
                                                    End If
                                                End With
                                            Next
                                        Next

                                        If InterfaceIDChanged Then TUser.Autorize.UpdateInterfaceRecordID()


                                        ' Incoming entries without a creation date (the Date
                                        ' default) get the current time before they are added to
                                        ' the live list.
                                        For x = OldUsrToChange.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            If OldUsrToChange.Autorize.IP_MAC(x).CreationDate = Nothing Then
                                                OldUsrToChange.Autorize.IP_MAC(x).CreationDate = Now
                                            End If
                                        Next

                                        TUser.LastRefDate = Now
                                        ' Unmatched incoming entries are new. Each is re-parented
                                        ' and its address lists refreshed, then added only if
                                        ' CleanCrendentialAndAdd returns True.
                                        For x = 0 To IP_MAC_NewFound.Length - 1  'Добавляем новые
                                            If IP_MAC_NewFound(x) = False Then
                                                Dim OldIPmac As Settings.IP_MAC_Info = OldUsrToChange.Autorize.IP_MAC(x)
                                                OldIPmac.Parent = TUser
                                                OldIPmac.RefreshAddressLists(LoginChanged:=False)
                                                Dim CanAdd As Boolean = CleanCrendentialAndAdd(OldIPmac)
                                                If CanAdd Then TUser.Autorize.IP_MAC.Add(OldIPmac)
                                            End If
                                        Next

                                        TUser.LastRefDate = Now
                                        Dim ToRemoveIPmac As New List(Of Settings.IP_MAC_Info)
                                        ' IP_MAC_OldFound indexes the stored list as it was before
                                        ' the additions. New entries were appended at the end, so
                                        ' positions 0 to the old count minus 1 still point to the
                                        ' original records.
                                        For x = 0 To IP_MAC_OldFound.Length - 1  'Убираем отсутствующие
                                            If IP_MAC_OldFound(x) = False Then
                                                Dim OldIPMACToRemove As Settings.IP_MAC_Info = TUser.Autorize.IP_MAC(x)
                                                OldIPMACToRemove.Dispose(0, True)
                                                ToRemoveIPmac.Add(OldIPMACToRemove)
                                            End If
                                        Next
                                        ' Removal happens after collecting, so removing items does
                                        ' not shift the indices used in the flag loop. Each
                                        ' removed entry is disposed once with the extra True
                                        ' argument and once more after removal.
                                        For x = ToRemoveIPmac.Count - 1 To 0 Step -1
                                            TUser.Autorize.IP_MAC.Remove(ToRemoveIPmac(x))
                                            ToRemoveIPmac(x).Dispose(0)
                                        Next
                                        TUser.LastRefDate = Now

                                        ' Any credential or address change re-provisions the
                                        ' client: the old state from PrevUser is removed from
                                        ' RADIUS and the DPI service, the incoming state is
                                        ' inserted, and a NetIdent trigger is queued.
                                        If NewAutorizeChanged Then
                                            ClearUserInRADIUS(PrevUser)
                                            InsertUserToRADIUS(OldUsrToChange)

                                            RemoveUserFromSkat(PrevUser, PrevUser.Billing.Tarif.SKAT_DPI_Name)
                                            UpdateUserInSkat(OldUsrToChange)
                                            MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(TUser, Settings.TriggerAction.NetIdent))
                                        End If
                                        ' The incoming Autorize keeps the stored start and stop
                                        ' dates. LastDaysAddInitiator is set to the cashier around
                                        ' those assignments and then reset to 0.
                                        OldUsrToChange.Autorize.LastDaysAddInitiator = CIND.GUID
                                        OldUsrToChange.Autorize._StartDate = .Autorize._StartDate
                                        OldUsrToChange.Autorize.Date1 = OldUsrToChange.Autorize.Date1
                                        OldUsrToChange.Autorize.LastDaysAddInitiator = CIND.GUID
                                        OldUsrToChange.Autorize._StopDate = .Autorize._StopDate
                                        OldUsrToChange.Autorize.Date2 = OldUsrToChange.Autorize.Date2
                                        OldUsrToChange.Autorize.LastDaysAddInitiator = 0
                                        ' The merged IP/MAC list from TUser is attached to the
                                        ' incoming Autorize before that object replaces TUser's.
                                        ' This way, login and password come from the edit while
                                        ' the reconciled entry list survives.
                                        OldUsrToChange.Autorize.IP_MAC = TUser.Autorize.IP_MAC

                                        .Autorize = OldUsrToChange.Autorize

                                        ProcessStopDate(TUser)
                                        TUser.LastRefDate = Now

                                        ReadToponyms(Nothing)

                                        GetAddressFromComponents(TUser)
                                        TUser.LastRefDate = Now

                                        ' In the flagged form with a flag other than "0", the user
                                        ' is not written to the database here and no last_users
                                        ' row is queued.
                                        If WithoutFields = False Then UpdateUserInDB(TUser)

                                        TUser.Billing.NoWaitCash = False
                                        If WithoutFields = False Then
                                            ' Queues an upsert into last_users with the client
                                            ' name passed through EscapeString, shortguid 0, the
                                            ' cashier id and the current Unix time. An existing
                                            ' key row is overwritten with these values.
                                            AddToSQLStack("INSERT INTO `last_users` (`user_login`, `shortguid`, `creator_id`, `actiontime`) VALUES ('" & EscapeString(OldUsrToChange.Autorize.Client) & "',0," & CIND.GUID & "," & DateToUNIXtime(Now) & ") ON DUPLICATE KEY UPDATE `user_login` = VALUES(`user_login`), `shortguid` = 0, `creator_id` = VALUES(`creator_id`), `actiontime` = VALUES(`actiontime`);", False, "-1", Settings.PaymentTypeID.BusinessRU)
                                        End If

                                        Dim diff101 As Single = (Now - d1).TotalSeconds

                                        ' The edit is logged against the cashier before the
                                        ' success reply is sent.
                                        WriteActionLog(Core_Base.InitiatorAction.ClientEdited, Core_Base.InitiatorType.Cashier, CIND.GUID, OldUsrToChange.Autorize.ShortGUID, 0, TUser.Autorize.Client)

                                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)

                                    Else
                                        ' API path: the target user is looked up again by
                                        ' MyCommand(2). If it is not found, the terminal gets
                                        ' "Client not found!" and GoTo 5 skips all
                                        ' post-processing.
                                        TUser = FindIndexCore.FindUSRindex2(MyCommand(2))
                                        If IsNothing(TUser) Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                                            GoTo 5
                                        End If

                                        Dim TrfInfo As Settings.TarifInfo = FindTarifIndex(MyCommand(8))
                                        Dim TrfGroup As Settings.GroupInfo = FindGroupIndex(MyCommand(9))

                                        Dim CheckDbl1 As User = Nothing
                                        Dim CheckDbl2 As User = Nothing
                                        Dim SelLoginUp As String = MyCommand(4).ToUpper

                                        ' Scans all other users from the end and stops at the
                                        ' first one whose uppercase login equals the requested
                                        ' login or whose client name equals MyCommand(3). Only one
                                        ' conflict is reported, and a user matching both counts as
                                        ' a login conflict.
                                        For x = UsersArray.Count - 1 To 0 Step -1
                                            With UsersArray(x)
                                                If .Autorize.ShortGUID <> TUser.Autorize.ShortGUID Then
                                                    If .Autorize.LoginUP = SelLoginUp Then
                                                        CheckDbl2 = UsersArray(x)
                                                        Exit For
                                                    ElseIf .Autorize.Client = MyCommand(3) Then
                                                        CheckDbl1 = UsersArray(x)
                                                        Exit For
                                                    End If
                                                End If
                                            End With
                                        Next

                                        ' Tariff and group are applied only when no name or login
                                        ' duplicate was found. The initiator is set when the
                                        ' tariff name differs in uppercase.
                                        If IsNothing(CheckDbl1) And IsNothing(CheckDbl2) Then
                                            If TUser.Billing.Tarif.NameUP <> MyCommand(7).ToUpper Then
                                                TUser.Billing.ChangeTariffInitiator = CIND.GUID
                                            End If
                                            TUser.Billing.SetGroup(MyCommand(8), False, , True)
                                            TUser.Billing.SetTarif(MyCommand(7), , , , , , , , , True)
                                        End If

                                        If IsNothing(CheckDbl1) = False Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1178), "ClientName"))
                                            GoTo 5
                                        ElseIf IsNothing(CheckDbl2) = False Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1178), "ClientLogin"))
                                            GoTo 5
                                        Else
                                            ' For every connection index the user is linked to,
                                            ' any other user already holding the requested IP
                                            ' (MyCommand(6)) rejects the edit with an IP duplicate
                                            ' message.
                                            For x = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                If TUser.Billing.LinkedToTik2(x) = True Then
                                                    Dim CheckDbl3 As List(Of User) = FindIndexCore.FindUsersFromIP(MyCommand(6), x)

                                                    For y = 0 To CheckDbl3.Count - 1
                                                        If CheckDbl3(y).Autorize.ShortGUID <> TUser.Autorize.ShortGUID Then
                                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1178), "IP"))
                                                            GoTo 5
                                                        End If
                                                    Next

                                                End If
                                            Next
                                        End If


                                        ' The new IP and MAC are written to the first IP/MAC
                                        ' entry, so the API path expects the user to have at least
                                        ' one entry.
                                        TUser.Autorize.Client = MyCommand(3)
                                        TUser.Autorize.Login = MyCommand(4)
                                        TUser.Autorize.Pass = MyCommand(5)
                                        TUser.Autorize.IP_MAC(0).IP = MyCommand(6)
                                        TUser.Autorize.IP_MAC(0).MAC = MyCommand(7)

                                        Core_Base.WriteActionLog(Core_Base.InitiatorAction.ClientEdited, Core_Base.InitiatorType.CashierAPI, CIND.GUID, OldUsrToChange.Autorize.ShortGUID, 0, TUser.Autorize.Client)

                                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                                    End If

                                    ' The two day lists are copied into new lists before being
                                    ' passed to CheckTariffFeeExist, so that call does not work on
                                    ' TUser's own lists.
                                    Dim DaysInMonthLastYear2neg As New List(Of Date)
                                    Dim DaysInMonthLastYear2pos As New List(Of Date)

                                    DaysInMonthLastYear2neg.AddRange(TUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                    DaysInMonthLastYear2pos.AddRange(TUser.Billing.DaysInLastMonthWithPositiveBallance2)

                                    BG_Fee.CheckTariffFeeExist(TUser, DaysInMonthLastYear2neg, DaysInMonthLastYear2pos)

                                    ' Both paths mark recommendations and speed limits for
                                    ' recomputation rather than recalculating them here.
                                    TUser.Billing.NeedToUpdateRecomendations = True
                                    TUser.Billing.NeedToUpdateSpeedLimits = True

                                    Dim FieldsChanged As Boolean = False
                                    ' Stock links are refreshed unless the flagged form carries
                                    ' "1" in element 2.
                                    If MyCommand.Length > 3 Then

                                        If MyCommand(2) = "1" Then
                                            FieldsChanged = True
                                        End If
                                    End If

                                    If FieldsChanged = False Then
                                        ' Collects distinct stock ids from Stock-type fields whose
                                        ' value is an array with a numeric second element. This is
                                        ' done for both the user's current fields and the incoming
                                        ' snapshot, so stock removed by the edit is refreshed too.
                                        Dim SelectedFields As New List(Of Long)
                                        For x = TUser.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                            With TUser.PersonalInfo.Fields(x)
                                                If .FieldType = FieldTypeInfo.Stock Then
                                                    If IsArray(.FieldValue) Then
                                                        If .FieldValue.Length > 1 Then
                                                            If IsNumeric(.FieldValue(1)) Then
                                                                If SelectedFields.IndexOf(CLng(.FieldValue(1))) < 0 Then
                                                                    SelectedFields.Add(CLng(.FieldValue(1)))
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End If
                                            End With
                                        Next

                                        For x = PrevFndFields.Count - 1 To 0 Step -1
                                            With PrevFndFields(x)
                                                If .FieldType = FieldTypeInfo.Stock Then
                                                    If IsArray(.FieldValue) Then
                                                        If .FieldValue.Length > 1 Then
                                                            If IsNumeric(.FieldValue(1)) Then
                                                                If SelectedFields.IndexOf(CLng(.FieldValue(1))) < 0 Then
                                                                    SelectedFields.Add(CLng(.FieldValue(1)))
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End If
                                            End With
                                        Next

                                        ' The ids are joined with commas and the trailing comma is
                                        ' trimmed; for example, ids 5 and 9 give "IN(5,9)".
                                        ' Nothing is queried when no ids were found or the SQL
                                        ' connection fails.
                                        If SelectedFields.Count > 0 Then
                                            Dim SQLLoad As New SQL("", NoWriteToLog:=True)
                                            If SQLLoad.isConnected Then
                                                Dim SB As New StringBuilder

                                                For Each cc As Long In SelectedFields
                                                    SB.Append(cc & ",")
                                                Next

                                                Dim NewStocks As List(Of Settings.Stock_DB) = SQLLoad.ReadStockQuery("SELECT * FROM `stock` WHERE `id` IN(" & SB.ToString.TrimEnd(",") & ");")

                                                For x = 0 To NewStocks.Count - 1
                                                    Dim SelIndex As Integer = -1
                                                    Dim FindedStock As Settings.StockItemInfo = FindIndexCore.FindStockItems(NewStocks(x).ID, SelIndex)
                                                    If IsNothing(FindedStock) = False Then
                                                        Dim TempLinkedList As New List(Of Settings.StockItemInfo.LinkedInfo)
                                                        ' Linked_To is a "/"-separated list of
                                                        ' "type|id|service[|value]" entries. Entries with
                                                        ' fewer than three parts or a non-numeric part are
                                                        ' skipped. A missing value defaults to 1, so
                                                        ' "2|15|3" becomes type 2, id 15, service 3, value
                                                        ' 1.
                                                        For Each chstr As String In NewStocks(x).Linked_To.Split("/")
                                                            Dim spt1() As String = chstr.Split("|")
                                                            Dim id As Long = 0
                                                            Dim ToTypeID As Integer = -1
                                                            Dim TikID As Long = 0
                                                            Dim vl As Decimal = Nothing
                                                            Dim SrvID As Long = 0

                                                            If spt1.Length > 2 Then
                                                                If IsNumeric(spt1(0)) And IsNumeric(spt1(1)) And IsNumeric(spt1(2)) Then
                                                                    ToTypeID = CInt(spt1(0))
                                                                    id = CLng(spt1(1))
                                                                    SrvID = CLng(spt1(2))
                                                                    If spt1.Length > 3 Then
                                                                        ' The value's decimal separator is normalised before
                                                                        ' CDec.
                                                                        vl = CDec(spt1(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                                    Else
                                                                        vl = 1
                                                                    End If
                                                                    TempLinkedList.Add(New Settings.StockItemInfo.LinkedInfo(ToTypeID, id, SrvID, vl))
                                                                End If
                                                            End If
                                                        Next
                                                        ' The in-memory stock item's links are replaced with
                                                        ' the freshly read list, then pushed to the users
                                                        ' holding that stock. The stock fee check runs once,
                                                        ' after all items are processed.
                                                        FindedStock.LinkedTo.Clear()
                                                        FindedStock.LinkedTo.AddRange(TempLinkedList)
                                                        UpdateStockFieldInUser(FindedStock)
                                                    End If
                                                Next
                                                CheckInitStockFee(TUser)

                                            End If

                                        End If

                                    Else

                                    End If

                                    ' Final refresh common to both paths: queue an Edited trigger,
                                    ' recompute status and turbo/promise-pay state, and update the
                                    ' remote copy. GoTo 5 jumps past all of this.
                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(TUser, Settings.TriggerAction.Edited, True, True, True, True))
                                    GetUserStatusON_NEW(TUser, Now)
                                    GetTurboAndPromisePay(TUser)

                                    UpdateUserInREMOTE(TUser)
5:
                                End With
                            Else
                                ' Only API-engine terminals are told about the failed permission
                                ' check, with a message carrying the cashier login; other
                                ' terminals receive no reply.
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)) '"Invalid login or pass of Cashier!"
                            End If
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            ' Any failure is logged and returned to the terminal as WAITER_BAD with the message
            ' and stack trace.
            ErrorToLog(ex)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub


End Module
End Namespace
