' Handles two cashier commands: adding or editing a tariff, and changing one billing property of a
' client. For tariffs, non-API terminals send a whole tariff as XML in MyCommand(1). A new GUID is
' appended to MyParams.Tarifs and linked to the cashier; a known GUID replaces the stored tariff
' in place, keeping its runtime queue IDs and user list, and every user on it is rebuilt in RADIUS
' and fee-checked. Both paths queue SQL and then flag each MTikObjects entry for queue-tree and
' address-list sync. API terminals instead send positional fields and get a WAITER or WAITER_BAD
' reply that echoes MyCommand(1); the billing-data command serves API terminals only.
Imports System.Xml.Serialization
Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Does nothing unless MyCommand has more than one entry, CIND is set and the cashier holds
    ''' ProcessTarifs. Only API terminals get a reply when the permission is missing; every other
    ''' failed precondition is silent.
    ''' </summary>
    Friend Sub Service_ADD_TARIFF(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then

                        ' Non-API terminals send the full tariff as XML in MyCommand(1). The API
                        ' branch below reads named fields from index 2 onward instead.
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then

                            Dim NewXMLDoc As New Xml.XmlDocument

                            ' Malformed XML throws here. The outer handler logs it, and no reply
                            ' is sent because this branch never serves API terminals.
                            NewXMLDoc.LoadXml(MyCommand(1))

                            Dim Temp_TarifInfo As TarifInfo = SLC2.GetTarifFromXML(NewXMLDoc.FirstChild, False, 999)

                            ' A Nothing result from the parser ends the command with no change, so
                            ' the limit recalculation and sync flags further down are skipped as
                            ' well.
                            If Not IsNothing(Temp_TarifInfo) Then
                                ' The lookup by GUID chooses the path: no stored tariff with this
                                ' GUID means an add, otherwise an edit of the existing one.
                                Dim CurrentTarif As TarifInfo = FindTarifIndexFromGUID(Temp_TarifInfo.GUID)

                                If IsNothing(CurrentTarif) Then
                                    ' The new GUID goes into both the cashier's LinkedObjects and
                                    ' CashierGroups. ProcessCashierGroups then re-evaluates them,
                                    ' so the cashier can use the tariff right away.
                                    CIND.LinkedObjects.Add(Temp_TarifInfo.GUID)
                                    CIND.CashierGroups.Add(Temp_TarifInfo.GUID)

                                    CIND.ProcessCashierGroups()

                                    WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Cashier, CIND.GUID,
                                                   Temp_TarifInfo.GUID, 0, Temp_TarifInfo.Name, "", "")

                                    ' The tariff must be appended before MakeTarifString, which is
                                    ' given its position as Count - 1. For example, with four
                                    ' tariffs before the add, the new one sits at index 4.
                                    MyParams.Tarifs.Add(Temp_TarifInfo)
                                    ' The terminal's permissions are resent after the cashier's
                                    ' linked objects changed above.
                                    SBG.SendPermissions(ConnectedTerminal)
                                    UpdateUserSideTariff(Temp_TarifInfo)

                                    Dim CMD As New List(Of String)
                                    Dim CMD_Values As New List(Of Object)
                                    Dim CMD_ValuesTypes As New List(Of Integer)

                                    NW.MakeTarifString(MyParams.Tarifs.Count - 1, CMD_Values, CMD_ValuesTypes, CMD, True)
                                    NW.MakeTarifString2(Temp_TarifInfo, CMD, False)

                                    ' MakeTarifString and MakeTarifString2 both append to CMD, but
                                    ' only its first two entries are queued. A failure here is
                                    ' only logged, and the tariff stays in MyParams.Tarifs.
                                    Try
                                        If CMD.Count > 0 Then AddToSQLStack(CMD(0), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)

                                        If CMD.Count > 1 Then AddToSQLStack(CMD(1), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                Else
                                    ' The edit is logged before any state changes, so it is
                                    ' recorded even if a later step throws.
                                    WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.Cashier, CIND.GUID,
                                                   Temp_TarifInfo.GUID, 0, Temp_TarifInfo.Name, "", "")

                                    ' An index of -1 skips the whole in-place replacement. The
                                    ' user loop below still runs, but with
                                    ' NeedToRecreateSpeedLimitInRADIUS left False.
                                    Dim CurTarifIndex As Integer = FindTarifIndexFromGUID2(CurrentTarif.GUID)
                                    Dim NeedToRecreateSpeedLimitInRADIUS As Boolean = False

                                    If CurTarifIndex > -1 Then
                                        MyParams.Tarifs(CurTarifIndex).UpdatedSkatProfile = False

                                        ' Uses non-short-circuit Or, so a change in either the
                                        ' UseCallerID flag or the CallerIDMode sets the flag. The
                                        ' flag later rewrites CallerID on dial-in users and queues
                                        ' PPP secret changes.
                                        NeedToRecreateSpeedLimitInRADIUS = Not Temp_TarifInfo.UseCallerID = MyParams.Tarifs(CurTarifIndex).UseCallerID Or Not Temp_TarifInfo.CallerIDMode = MyParams.Tarifs(CurTarifIndex).CallerIDMode

                                        Dim IsPPPprofileChanges As Boolean = False

                                        ' A change in either PPP profile field triggers a
                                        ' credential refresh for every IP_MAC entry of the users
                                        ' attached to the tariff.
                                        If Not MyParams.Tarifs(CurTarifIndex).PPPprofile = Temp_TarifInfo.PPPprofile Or Not MyParams.Tarifs(CurTarifIndex).PPPprofile2 = Temp_TarifInfo.PPPprofile2 Then IsPPPprofileChanges = True

                                        ' The parsed object has no runtime state of its own. The
                                        ' user list and every PCQ queue ID are copied from the
                                        ' stored tariff, so the replacement keeps the queues
                                        ' already assigned to it.
                                        Temp_TarifInfo.UsersFromTarif = MyParams.Tarifs(CurTarifIndex).UsersFromTarif

                                        Temp_TarifInfo.PCQ_Blocled_DOWN_ID = MyParams.Tarifs(CurTarifIndex).PCQ_Blocled_DOWN_ID
                                        Temp_TarifInfo.PCQ_Blocled_UP_ID = MyParams.Tarifs(CurTarifIndex).PCQ_Blocled_UP_ID

                                        Temp_TarifInfo.PCQ_Credit_DOWN_ID = MyParams.Tarifs(CurTarifIndex).PCQ_Credit_DOWN_ID
                                        Temp_TarifInfo.PCQ_Credit_UP_ID = MyParams.Tarifs(CurTarifIndex).PCQ_Credit_UP_ID

                                        Temp_TarifInfo.PCQ_DOWN_ID = MyParams.Tarifs(CurTarifIndex).PCQ_DOWN_ID
                                        Temp_TarifInfo.PCQ_Turbo_DOWN_ID = MyParams.Tarifs(CurTarifIndex).PCQ_Turbo_DOWN_ID
                                        Temp_TarifInfo.PCQ_Turbo_UP_ID = MyParams.Tarifs(CurTarifIndex).PCQ_Turbo_UP_ID
                                        Temp_TarifInfo.PCQ_UP_ID = MyParams.Tarifs(CurTarifIndex).PCQ_UP_ID

                                        ' The old DPI name is kept before the overwrite at the
                                        ' replacement step, because RemoveUserFromSkat needs the
                                        ' name the users were registered under.
                                        Dim NeedToRecreateSKATprofile As Boolean = Not MyParams.Tarifs(CurTarifIndex).SKAT_DPI_Name = Temp_TarifInfo.SKAT_DPI_Name

                                        Dim OLD_SKAT_DPI_Name As String = MyParams.Tarifs(CurTarifIndex).SKAT_DPI_Name

                                        ' Replaces the list entry by index. Users whose
                                        ' Billing.Tarif still points at the old object are
                                        ' repointed in the user loop below.
                                        MyParams.Tarifs(CurTarifIndex) = Temp_TarifInfo
                                        UpdateUserSideTariff(Temp_TarifInfo)

                                        If NeedToRecreateSKATprofile Then
                                            If MyParams.SkatSyncEnabled Then
                                                ' When SkatSyncEnabled is on, each user in
                                                ' UsersArray is removed under the old name and then
                                                ' updated, iterating from the end of the array.
                                                For h = UsersArray.Count - 1 To 0 Step -1
                                                    RemoveUserFromSkat(UsersArray(h), OLD_SKAT_DPI_Name)
                                                    UpdateUserInSkat(UsersArray(h))
                                                Next
                                            End If
                                        End If
                                        If IsPPPprofileChanges = True Then
                                            Try
                                                ' Walks the UsersFromTarif list that was copied from
                                                ' the old tariff above. The first exception stops
                                                ' the refresh of all remaining entries and is only
                                                ' logged.
                                                For h = Temp_TarifInfo.UsersFromTarif.Count - 1 To 0 Step -1
                                                    Dim CU As User = Temp_TarifInfo.UsersFromTarif(h)

                                                    For b = CU.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                        Dim CC As IP_MAC_Info = CU.Autorize.IP_MAC(b)

                                                        CC.RefreshCrendentials(False)
                                                    Next
                                                Next
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False, False)
                                            End Try
                                        End If

                                        Dim CMD As New List(Of String)
                                        Dim CMD_Values As New List(Of Object)
                                        Dim CMD_ValuesTypes As New List(Of Integer)

                                        ' Unlike the add path, this passes the existing index, so
                                        ' the statements describe the entry that was just
                                        ' replaced.
                                        NW.MakeTarifString(CurTarifIndex, CMD_Values, CMD_ValuesTypes, CMD, True)
                                        NW.MakeTarifString2(Temp_TarifInfo, CMD, False)

                                        Try
                                            If CMD.Count > 0 Then AddToSQLStack(CMD(0), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)

                                            If CMD.Count > 1 Then AddToSQLStack(CMD(1), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                    End If

                                    ' Runs for both add and edit and matches users by tariff GUID.
                                    ' ClearUserInRADIUS comes before the tariff swap and
                                    ' InsertUserToRADIUS comes after the fee checks, so each
                                    ' matching user's RADIUS data is rebuilt from the new tariff.
                                    For i = UsersArray.Count - 1 To 0 Step -1
                                        Dim CurUser As User = UsersArray(i)

                                        If CurUser.Billing.Tarif.GUID = Temp_TarifInfo.GUID Then

                                            'delete old ppp_profile, profile_RX_TX and 
                                            ClearUserInRADIUS(CurUser)

                                            CurUser.Billing.Tarif = Temp_TarifInfo
                                            CurUser.Billing.NeedToUpdateSpeedLimits = True

                                            ' Only dial-in users are touched, and only when the
                                            ' caller-ID settings changed. CallerID becomes the IP
                                            ' or the MAC according to the mode and is blanked when
                                            ' UseCallerID is off; any other mode leaves it as it
                                            ' was.
                                            If CurUser.Autorize.DialIn And NeedToRecreateSpeedLimitInRADIUS Then
                                                For b = CurUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                    Dim CurCIP As IP_MAC_Info = CurUser.Autorize.IP_MAC(b)

                                                    If Temp_TarifInfo.UseCallerID Then
                                                        Select Case Temp_TarifInfo.CallerIDMode
                                                            Case TarifInfo.TarifCallerIDMode.IP_Address
                                                                CurCIP.CallerID = CurCIP.IP
                                                            Case TarifInfo.TarifCallerIDMode.MAC_Address
                                                                CurCIP.CallerID = CurCIP.MAC
                                                        End Select
                                                    Else
                                                        CurCIP.CallerID = ""
                                                    End If

                                                Next

                                                ' Queues one Change action for each pair of
                                                ' MTikObjects entry and IP_MAC entry. For example, 2
                                                ' entries and a user with 3 addresses give 6 queued
                                                ' DelayedAction2 items.
                                                For h = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                                    Dim CurMT As MikroTikObjects = MyParams.MTikObjects(h)
                                                    For b = CurUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                        Dim CIP As IP_MAC_Info = CurUser.Autorize.IP_MAC(b)
                                                        Dim DA As New DelayedAction2(Nothing, CIP, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                        AddToActionStack(DA, CurMT)
                                                    Next
                                                Next
                                            End If

                                            ' The last-month negative and positive balance days
                                            ' are copied into new lists, and the fee checks below
                                            ' receive these copies.
                                            Dim DateWithNeg As New List(Of Date)
                                            Dim DateWithPos As New List(Of Date)

                                            DateWithNeg.AddRange(CurUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                            DateWithPos.AddRange(CurUser.Billing.DaysInLastMonthWithPositiveBallance2)

                                            ' A user blocked for NoMoneyToFee whose new tariff is
                                            ' PreFee is queued for an unblock check, so the block
                                            ' is re-evaluated under the new tariff.
                                            If CurUser.Billing.BlockReason = BlockReasonInfo.NoMoneyToFee And
                                                CurUser.Billing.Tarif.PayTime = PayTimeInfo.PreFee Then
                                                AddCheckUnblock(CurUser)
                                            End If

                                            BG_Fee.CheckTariffFeeExist(CurUser, DateWithNeg, DateWithPos, False, False, Date.MinValue, Nothing, False, False, Nothing, False, False)

                                            ' After the tariff fee check, services are checked
                                            ' only when their DstService exists and is paid
                                            ' WithFee. Services without a target are skipped.
                                            For n = CurUser.Billing.CurServices.Count - 1 To 0 Step -1
                                                Dim CurrentService As CurServiceInfo = CurUser.Billing.CurServices(n)

                                                Dim ServiceInfo As CustomServiceInfo = CurrentService.DstService

                                                If Not IsNothing(ServiceInfo) Then
                                                    If ServiceInfo.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.WithFee Then
                                                        BG_Fee.CheckServiceFeeExist(CurUser, ServiceInfo, DateWithNeg, DateWithPos, False, False, Date.MinValue, Nothing)
                                                    End If
                                                End If
                                            Next

                                            InsertUserToRADIUS(CurUser)
                                            ' The user has already been re-inserted into RADIUS
                                            ' above. The remote update and the recommendations
                                            ' flag follow, so both reflect the new tariff.
                                            UpdateUserInREMOTE(CurUser, Nothing, -1)

                                            CurUser.Billing.NeedToUpdateRecomendations = True
                                        End If
                                    Next

                                End If

                                ' Reached after both add and edit. It recalculates limits, marks
                                ' tariffs for resend, and prepares each MTikObjects entry for a
                                ' sync.
                                BG_Worker.CalculateLimits()
                                NeedToResend_Tarifs = True
                                For h = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim CurMT As MikroTikObjects = MyParams.MTikObjects(h)

                                    ' MT_Sync is created with its own controller on first use, so
                                    ' the condition that follows always holds.
                                    If IsNothing(CurMT.MT_Sync) Then
                                        CurMT.MT_Sync = New SyncStates With {
                                            .Back_MT_Controller = New MT_Controller(CurMT)
                                        }
                                    End If

                                    If Not IsNothing(CurMT.MT_Sync) Then
                                        ' The IndexOf checks add OnlyQueueTree and OnlyAdrList at
                                        ' most once each. Several tariff edits before one sync
                                        ' therefore leave each action listed a single time.
                                        If CurMT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then
                                            CurMT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                                        End If
                                        If CurMT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                            CurMT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                        End If

                                        CurMT.NeedToSync = True
                                    End If
                                Next

                            End If
                        Else
                            ' API path: MyCommand(2) is the tariff name, looked up by name. A
                            ' match means the name is taken and is answered with WAITER_BAD.
                            Dim Temp_TarifInfo As TarifInfo = FindTarifIndex(MyCommand(2), False, Nothing)

                            If IsNothing(Temp_TarifInfo) Then
                                Temp_TarifInfo = New TarifInfo

                                ' API callers supply no GUID, so GetRandomString generates one
                                ' here.
                                Temp_TarifInfo.GUID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                Temp_TarifInfo.Name = MyCommand(2)
                                ' Fields 3 to 13 must all be present. A missing index or an
                                ' unconvertible value throws, and the outer handler reports it to
                                ' the API terminal as WAITER_BAD. Decimal fields swap
                                ' BadDecimalSeparator for GoodDecimalSeparator before the implicit
                                ' conversion.
                                Temp_TarifInfo.TrafficCost = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                Temp_TarifInfo.TrafficCostOut = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                Temp_TarifInfo.TopRx = MyCommand(5)
                                Temp_TarifInfo.TopTx = MyCommand(6)
                                Temp_TarifInfo.Credit = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                Temp_TarifInfo.DefaultBallance = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                ' The option is True only when field 9 is 0. For example, "0"
                                ' gives True and "1" gives False.
                                Temp_TarifInfo.DefaultBallanceOption = CInt(MyCommand(9)) = 0
                                Temp_TarifInfo.DayCost = MyCommand(10).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                Temp_TarifInfo.PortPay = MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                Temp_TarifInfo.PayTime = MyCommand(12)
                                Temp_TarifInfo.DayOrMonthCost = MyCommand(13)

                                ' Unlike the XML path, the GUID is added only to LinkedObjects. It
                                ' is not added to CashierGroups, and ProcessCashierGroups is not
                                ' called.
                                CIND.LinkedObjects.Add(Temp_TarifInfo.GUID)

                                WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.CashierAPI, CIND.GUID,
                                               Temp_TarifInfo.GUID, 0, Temp_TarifInfo.Name, "", "")

                                MyParams.Tarifs.Add(Temp_TarifInfo)

                                Dim SQLCMD As New List(Of String)

                                NW.MakeTarifString2(Temp_TarifInfo, SQLCMD, False)

                                ' Only the last statement produced by MakeTarifString2 is queued.
                                ' MakeTarifString is never called on this path.
                                If SQLCMD.Count > 0 Then AddToSQLStack(SQLCMD(SQLCMD.Count - 1), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)

                                SQLCMD.Clear()
                                SQLCMD = Nothing

                                SBG.SendPermissions(ConnectedTerminal)
                                ' The success reply echoes MyCommand(1) together with True. It is
                                ' sent before UpdateUserSideTariff runs, so an exception in that
                                ' call still reaches the handler and produces a later WAITER_BAD.
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                                UpdateUserSideTariff(Temp_TarifInfo)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), $"Tariff with name '{MyCommand(2)}' already exist!"})
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Strings(1125) is formatted with the cashier's login to build the
                            ' permission-denied text.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Only API terminals receive the exception message and stack trace. Other terminals
            ' get the error in the log only.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Serves API terminals with a cashier set; everything else returns silently. MyCommand(2) is
    ''' the client's short GUID, (3) the property code and (4) onward the values. Each failure path
    ''' exits right after its WAITER_BAD, so at most one reply is sent.
    ''' </summary>
    Friend Sub Service_SET_BILLING_DATA(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try

            If Not IsNothing(CIND) And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                    ' Implicit string-to-Long conversion. Non-numeric input throws and comes back
                    ' to the terminal as WAITER_BAD.
                    Dim ClientShortGUI As Long = MyCommand(2)

                    Dim CurClient As User = FindUSRindexFromShortGUID(ClientShortGUI, 0, Nothing, -1)
                    If Not IsNothing(CurClient) Then
                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID,
                                       CurClient.Autorize.ShortGUID, 0, CurClient.Autorize.Client, "", "")
                        ' The property code is passed through Int before matching, so only whole
                        ' numbers 0 to 17 reach a named case.
                        Select Case Int(MyCommand(3))
                            Case 0 'Tarif
                                Dim NewTarif As TarifInfo = FindTarifIndexFromGUID(MyCommand(4))

                                ' A tariff that is not in the cashier's LinkedObjects is treated
                                ' as missing and gets the same "not found" reply.
                                If Not IsNothing(NewTarif) AndAlso CIND.LinkedObjects.IndexOf(NewTarif.GUID) < 0 Then
                                    NewTarif = Nothing
                                End If

                                If Not IsNothing(NewTarif) Then
                                    ' Choosing the client's current tariff changes nothing but is
                                    ' still answered with success.
                                    If Not CurClient.Billing.Tarif.GUID = NewTarif.GUID Then

                                        CurClient.Billing.ChangeTariffInitiator = CIND.GUID

                                        ' MyCommand(5) is inverted with Not before it is passed as
                                        ' SetTarif's second argument.
                                        CurClient.Billing.SetTarif(NewTarif.Name, Not CBool(MyCommand(5)), False, False, False, False, False, False, False, True, False, False)
                                    End If
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tarif not found!"})
                                    Exit Sub
                                End If
                            Case 1 ' Next tarif
                                ' For the next tariff, index 5 holds the GUID, index 4 the binary
                                ' date, index 6 the admin-pay flag, and index 7 is read only when
                                ' the array has more than seven entries.
                                Dim NewTarif As TarifInfo = FindTarifIndexFromGUID(MyCommand(5))

                                If Not IsNothing(NewTarif) AndAlso CIND.LinkedObjects.IndexOf(NewTarif.GUID) < 0 Then
                                    NewTarif = Nothing
                                End If

                                If Not IsNothing(NewTarif) Then
                                    CurClient.Billing.NextTarif = NewTarif.GUID
                                    CurClient.Billing.NextTarifChangeDate = DateFromBinary(MyCommand(4))
                                    CurClient.Billing.PayWithAdminsChangeTarif = MyCommand(6)
                                    If MyCommand.Length > 7 Then
                                        CurClient.Billing.NextTariffAtPayTime = MyCommand(7)
                                    End If
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tarif not found!"})
                                    Exit Sub
                                End If
                            Case 2 'Next tarif date
                                ' Only the date is changed; the client's NextTarif is neither
                                ' checked nor changed.
                                Dim NewDate As Date = DateFromBinary(MyCommand(4))

                                CurClient.Billing.NextTarifChangeDate = NewDate
                            Case 3 'Group
                                Dim NewGroup As GroupInfo = FindGroupIndexFromGUID(MyCommand(4))

                                If Not IsNothing(NewGroup) AndAlso CIND.LinkedObjects.IndexOf(NewGroup.GUID) < 0 Then
                                    NewGroup = Nothing
                                End If
                                If Not IsNothing(NewGroup) Then
                                    CurClient.Billing.SetGroup(NewGroup.Name, False, False, True)
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"})
                                    Exit Sub
                                End If
                            Case 4 'Personal credit
                                ' The separator is normalised before CSng. The converted text is
                                ' written back into MyCommand(4).
                                MyCommand(4) = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                CurClient.Billing.PersonalCredit = CSng(MyCommand(4))
                            Case 5 'Credit algoritm
                                CurClient.Billing.PersonalCreditAlgoritm = MyCommand(4)
                            Case 6 'Personal fee
                                MyCommand(4) = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                CurClient.Billing.PersonalFee = MyCommand(4)
                            Case 7 'Fee algoritm
                                ' CSng then CInt rounds fractional codes with banker's rounding.
                                ' For example, "2.5" gives 2 and "3.5" gives 4.
                                CurClient.Billing.PersonalFeeAlgoritm = CInt(CSng(MyCommand(4)))
                            Case 8 'Interface
                                ' Every InterfaceBallance of every ConnectParams entry is compared
                                ' with the value as a Long. No match leaves the interface
                                ' unchanged but still replies WAITER. With several matches, the
                                ' reverse loops make the match with the lowest indices win.
                                For n = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                    For i = MyParams.ConnectParams(n).InterfaceBallance.Count - 1 To 0 Step -1
                                        Dim IC As InterfaceBallanceInfo = MyParams.ConnectParams(n).InterfaceBallance(i)

                                        If IC.GUID = CLng(MyCommand(4)) Then
                                            CurClient.Autorize.InterfaseName = IC.InterfaceName
                                        End If
                                    Next
                                Next

                            Case 9
                                CurClient.Billing.PersonalCreditPlaneDisable = MyCommand(4)
                            Case 10
                                CurClient.Billing.PersonalFeePlaneDisable = MyCommand(4)
                            Case 11 'Personal credit plane disable time
                                CurClient.Billing.PersonalCreditDisableTime = DateFromBinary(MyCommand(4))
                            Case 12 'Personal fee plane disable time
                                CurClient.Billing.PersonalFeeDisableTime = DateFromBinary(MyCommand(4))
                            Case 13 'Creation date
                                CurClient.Billing.CreationDate = DateFromBinary(MyCommand(4))
                            Case 14 'WAN interface
                                CurClient.Billing.WAN_Interface = MyCommand(4)
                            Case 15 'CreditDisableAtTariffChanged
                                CurClient.Billing.PersonalCreditDisableAtTariffChanged = MyCommand(4)
                            Case 16 'FeeDisableAtTariffChanged
                                CurClient.Billing.PersonalFeeDisableAtTariffChanged = MyCommand(4)
                            Case 17 'MoneyAccount
                                ' Unlike tariffs and groups, the money account is not checked
                                ' against the cashier's LinkedObjects.
                                Dim ACC As MoneyAccountInfo = FindMoneyAccountFromGUID(MyCommand(4))
                                If Not IsNothing(ACC) Then
                                    CurClient.Billing.MoneyAccount = ACC.GUID
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Money account not found!"})
                                    Exit Sub
                                End If
                            Case Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown property!"})
                                Exit Sub
                        End Select

                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                        Exit Sub
                    End If

                    ' Reached only when the chosen case did not exit early. Any case that merely
                    ' assigns a value ends up here.
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ' Conversion errors from any case arrive here. Since this method passes its
            ' precondition only for API terminals, each such error is answered with WAITER_BAD.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
End Module
End Namespace
