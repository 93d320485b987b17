' Applies an edit-user command from a connected terminal. The edited user comes either from a user
' object already parked on the terminal under the waiter GUID, or from XML carried in the command.
' It is matched to the live user by short GUID. When the cashier may edit clients, the handler
' takes one of two paths. Ordinary terminals merge billing, limits, personal data and IP/MAC
' bindings into the live object, re-sync RADIUS and Skat on identity changes, then persist.
' API-engine terminals instead apply flat command fields after checking name, login and IP
' uniqueness. Both paths then recheck fees, queue an Edited trigger, push the user remotely and
' answer WAITER or WAITER_BAD echoing command element 1.
Imports System.Data.Odbc
Imports Microsoft.VisualBasic.CallType
Imports Newtonsoft.Json
Imports System.ServiceProcess
Imports Renci.SshNet
Imports System.Web.Script.Serialization
Imports System.Management
Imports ZentaLia.Settings
Imports ZentaLia.Settings.SendMSGSubClass
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' MyCommand element 1 is the waiter id echoed in every reply, including the error reply from
    ''' the catch block. Element 2 is either a short flag or the user XML. Element 4, when present,
    ''' gates extra billing fields. The API path reads further elements by position. CIND is the
    ''' cashier whose permission and GUID are checked and recorded.
    ''' </summary>
    Friend Sub Service_EDIT_USER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            ' A command with only one element does nothing and sends no reply.
            If MyCommand.Length > 1 Then
                Dim dtStart As Date = Now
                Dim NewUsr As User = Nothing
                Dim OldUsr As User
                ' A user object parked on the terminal is consumed only when its WaiterGUID equals
                ' element 1. It is cleared here so it is used once, and XML parsing is skipped.
                If Not IsNothing(ConnectedTerminal.GlobalCurUsr.Usr) Then
                    If ConnectedTerminal.GlobalCurUsr.WaiterGUID = CLng(MyCommand(1)) Then
                        NewUsr = ConnectedTerminal.GlobalCurUsr.Usr
                        ConnectedTerminal.GlobalCurUsr.WaiterGUID = 0
                        ConnectedTerminal.GlobalCurUsr.Usr = Nothing
                        GoTo skip0
                    End If
                End If
                ' Elements 2 and 3 hold the XML. When element 2 is shorter than 10 characters it
                ' is read as a flag, for example "0", and the XML is taken from element 3; a
                ' longer element 2 is itself the XML.
                If MyCommand(2).Length < 10 Then
                    NewUsr = SLC2.GetUserFromXML(MyCommand(3), True)
                Else
                    NewUsr = SLC2.GetUserFromXML(MyCommand(2), True)
                End If

skip0:


                ' If no user could be obtained, or no live user matches below, the method ends
                ' silently without a reply.
                If Not IsNothing(NewUsr) Then
                    Dim ActUsr As User = Nothing
                    Dim ind2 As Integer = NewUsr.Ind
                    ' The live user is found by the incoming short GUID, with the parsed user's
                    ' Ind passed as the index argument.
                    ActUsr = FindIndexCore.FindUSRindexFromShortGUID(NewUsr.Autorize.ShortGUID, 0, Nothing, ind2)
                    If Not IsNothing(ActUsr) Then
                        ' OldUsr keeps a snapshot taken before any change. The RADIUS and Skat
                        ' calls use it further down to remove the previous identity.
                        OldUsr = ActUsr.Clone
                        ' NoWaitCash stays True while the live object is being rewritten, and the
                        ' normal path sets it back to False after the database update.
                        ActUsr.Billing.NoWaitCash = True
                        ' ShortGUID2 is copied from the live user into the incoming Autorize,
                        ' because that Autorize later replaces the live one wholesale.
                        NewUsr.Autorize.ShortGUID2 = ActUsr.Autorize.ShortGUID2
                        ' With no cashier, or without EditClient permission, only API-engine
                        ' terminals receive a refusal; other terminals get no reply.
                        If Not IsNothing(CIND) Then
                            If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                                With ActUsr
                                    ' Ordinary terminals send a full user object to merge.
                                    ' API-engine terminals take the Else branch, which works from
                                    ' positional command fields.
                                    If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        ' The cashier is recorded as tariff-change initiator only
                                        ' when the tariff GUID actually differs, and before
                                        ' SetTarif replaces the tariff.
                                        If Not .Billing.Tarif.GUID = NewUsr.Billing.Tarif.GUID Then .Billing.ChangeTariffInitiator = CIND.GUID
                                        ActUsr.LastRefDate = Now

                                        ' These two values flow from the live user into the
                                        ' incoming one. NewUsr is the object later handed to the
                                        ' RADIUS and Skat updates, so it carries the live values
                                        ' rather than the client's.
                                        NewUsr.Billing.ScheduledPaying = .Billing.ScheduledPaying
                                        NewUsr.Billing._BlockedWithNoMoney = .Billing._BlockedWithNoMoney

                                        .Billing.CreationDate = NewUsr.Billing.CreationDate
                                        .Billing.BurstProz = NewUsr.Billing.BurstProz
                                        .Billing.BurstTime = NewUsr.Billing.BurstTime
                                        ' Tariff and group are applied by name through their
                                        ' setters, not by copying the incoming objects, so the
                                        ' live user holds what SetTarif and SetGroup resolve.
                                        .Billing.SetTarif(NewUsr.Billing.Tarif.Name, False, False, False, False, False, False, False, False, True, True, False)
                                        .Billing.SetGroup(NewUsr.Billing.Group.Name, False, False, True)
                                        .Billing.MasterGUID = NewUsr.Billing.MasterGUID
                                        .Billing.NextTarif = NewUsr.Billing.NextTarif
                                        ' Personal fee, credit and guaranteed-speed settings are
                                        ' copied only when element 4 equals 1. A shorter command,
                                        ' or any other value, keeps the live user's settings.
                                        If MyCommand.Length > 4 Then
                                            If MyCommand(4) = 1 Then
                                                .Billing.PersonalFee = NewUsr.Billing.PersonalFee
                                                .Billing.PersonalFeeAlgoritm = NewUsr.Billing.PersonalFeeAlgoritm
                                                .Billing.PersonalCredit = NewUsr.Billing.PersonalCredit
                                                .Billing.PersonalCreditAlgoritm = NewUsr.Billing.PersonalCreditAlgoritm
                                                .Billing.PersonalGuarantieedSpeed = NewUsr.Billing.PersonalGuarantieedSpeed
                                                .Billing.PersonalGuarantieedType = NewUsr.Billing.PersonalGuarantieedType
                                                .Billing.SendToTelegram = NewUsr.Billing.SendToTelegram
                                            End If
                                        End If
                                        .Billing.Priority = NewUsr.Billing.Priority
                                        .Billing.TimeBilling = NewUsr.Billing.TimeBilling
                                        .Billing.UsePersonalGuarantieedSpeed = NewUsr.Billing.UsePersonalGuarantieedSpeed
                                        .Billing.UsePersonalSpeed = NewUsr.Billing.UsePersonalSpeed
                                        .Billing.UseTimeBilling = NewUsr.Billing.UseTimeBilling

                                        .Billing.TopRx = NewUsr.Billing.TopRx
                                        .Billing.TopTx = NewUsr.Billing.TopTx

                                        .Billing.WAN_Interface = NewUsr.Billing.WAN_Interface
                                        .Billing.NoBalanceThisUser = NewUsr.Billing.NoBalanceThisUser

                                        ' A money-account change records the cashier as the last
                                        ' changer, and only when the account really differs.
                                        If Not .Billing.MoneyAccount = NewUsr.Billing.MoneyAccount Then
                                            ActUsr.Billing.LastMoneyAccountChanger = CIND.GUID
                                            .Billing.MoneyAccount = NewUsr.Billing.MoneyAccount
                                        End If

                                        ' The same element-4 flag also enables copying traffic
                                        ' tops, last cash add, next tariff and its change date,
                                        ' creation date and the external service user IDs.
                                        If MyCommand.Length > 4 Then
                                            If MyCommand(4) = "1" Then
                                                .Billing.TopRx = NewUsr.Billing.TopRx
                                                .Billing.TopTx = NewUsr.Billing.TopTx
                                                .Billing.LastCashAdd = NewUsr.Billing.LastCashAdd
                                                .Billing.NextTarif = NewUsr.Billing.NextTarif
                                                .Billing.NextTarifChangeDate = NewUsr.Billing.NextTarifChangeDate
                                                .Billing.CreationDate = NewUsr.Billing.CreationDate
                                                .Billing.PersonalFee = NewUsr.Billing.PersonalFee
                                                .Billing.PersonalCredit = NewUsr.Billing.PersonalCredit
                                                .Billing.SmotreshkaUserID = NewUsr.Billing.SmotreshkaUserID
                                                .Billing.TV24hUserID = NewUsr.Billing.TV24hUserID
                                                .Billing.OmegaTVUserID = NewUsr.Billing.OmegaTVUserID
                                                .Billing.TrinitY_UserID = NewUsr.Billing.TrinitY_UserID
                                                .Billing.Sweet_UserID = NewUsr.Billing.Sweet_UserID
                                                .Billing.ProstoTV_UserID = NewUsr.Billing.ProstoTV_UserID

                                            End If
                                        End If
                                        ' The incoming day-limit object replaces the live one, but
                                        ' the running counters are restored from the previous
                                        ' object. For example, if the live CurDayMoney was 40 and
                                        ' the client sent 0, it is still 40 afterwards. The same
                                        ' holds for day start, the active flag and bonus traffic.
                                        Dim TMPDayLimits = .DayTrafLimits
                                        .DayTrafLimits = NewUsr.DayTrafLimits
                                        .DayTrafLimits.CurDayFeeMoney = TMPDayLimits.CurDayFeeMoney
                                        .DayTrafLimits.CurDayMoney = TMPDayLimits.CurDayMoney
                                        .DayTrafLimits.CurDayStart = TMPDayLimits.CurDayStart
                                        .DayTrafLimits.TrafLimActive = TMPDayLimits.TrafLimActive
                                        .DayTrafLimits.BonusDayTrafRx = TMPDayLimits.BonusDayTrafRx
                                        .DayTrafLimits.BonusDayTrafTx = TMPDayLimits.BonusDayTrafTx

                                        ' As with day limits, the month configuration comes from
                                        ' the client while month start, the active flag and bonus
                                        ' traffic survive from the live object.
                                        Dim TMPMonthLimits = .MonthTrafLimits
                                        .MonthTrafLimits = NewUsr.MonthTrafLimits
                                        .MonthTrafLimits.CurMonthStart = TMPMonthLimits.CurMonthStart
                                        .MonthTrafLimits.TrafLimActive = TMPMonthLimits.TrafLimActive
                                        .MonthTrafLimits.BonusMonthTrafRx = TMPMonthLimits.BonusMonthTrafRx
                                        .MonthTrafLimits.BonusMonthTrafTx = TMPMonthLimits.BonusMonthTrafTx

                                        ' An address change clears the stored coordinates.
                                        ' GetAddressFromComponents runs near the end of this path.
                                        If Not NewUsr.PersonalInfo.Address = .PersonalInfo.Address Then ActUsr.Billing.AdrCoords = ""
                                        ' The phone-change hooks run before PersonalInfo is
                                        ' replaced, while the live object still holds the previous
                                        ' number passed in as the first argument.
                                        If Not NewUsr.PersonalInfo.MobileTel = .PersonalInfo.MobileTel Then
                                            ActUsr.PersonalInfo.UpdateWinkWhetTelChanged(.PersonalInfo.MobileTel, NewUsr.PersonalInfo.MobileTel)
                                            ActUsr.PersonalInfo.UpdateTelegramTel()
                                        End If
                                        ' The live custom field list is saved first. When the
                                        ' command has at least four elements and element 2 is "0",
                                        ' that list is put back after PersonalInfo is replaced, so
                                        ' the client's field values are ignored.
                                        Dim FLDS = .PersonalInfo.Fields
                                        .PersonalInfo = NewUsr.PersonalInfo
                                        If MyCommand.Length > 3 Then
                                            If MyCommand(2) = "0" Then .PersonalInfo.Fields = FLDS
                                        End If
                                        NewUsr.ActiveState.SpdLimIndexAndID = .ActiveState.SpdLimIndexAndID
                                        NewUsr.ActiveState.HotSpotUserIndexAndID = .ActiveState.HotSpotUserIndexAndID
                                        ' The incoming sub-objects are re-parented to the live
                                        ' user, since they were built under the parsed user and
                                        ' are about to be attached to or merged with ActUsr.
                                        .PersonalInfo.Parent = ActUsr
                                        NewUsr.Autorize.Parent = ActUsr
                                        NewUsr.ActiveState.Parent = ActUsr
                                        NewUsr.Billing.Parent = ActUsr
                                        NewUsr.ActiveState._LastActivityFromTikGUID = ActUsr.ActiveState._LastActivityFromTikGUID
                                        ' Two parallel lists are built from the global field
                                        ' definitions of IP-address type: listValues holds each
                                        ' field GUID, and listKeys holds the matching
                                        ' ParentArray(0) passed to SetPool as the pool key.
                                        Dim listKeys As New List(Of Long)
                                        Dim listValues As New List(Of Long)
                                        For i As Integer = MyParams.FieldsList.Count - 1 To 0 Step -1
                                            With MyParams.FieldsList(i)
                                                If .FieldType = FieldTypeInfo.IP_Address Then
                                                    listValues.Add(.GUID)
                                                    listKeys.Add(.ParentArray(0))
                                                End If
                                            End With
                                        Next

                                        ' Each non-empty IP-type field value in ActUsr's field
                                        ' list is passed to SetPool with False, under the pool key
                                        ' found at the same list position.
                                        For i As Integer = ActUsr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                            With ActUsr.PersonalInfo.Fields(i)
                                                Dim k = listValues.IndexOf(.FieldGUID)
                                                If k > -1 Then
                                                    If .FieldValue.ToString.Length > 0 Then SetPool(.FieldValue, False, listKeys(k))
                                                End If
                                            End With
                                        Next

                                        ' Each non-empty IP-type field value in the incoming field
                                        ' list is then passed to SetPool with True, after the
                                        ' False pass.
                                        For i As Integer = NewUsr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                            With NewUsr.PersonalInfo.Fields(i)
                                                Dim k = listValues.IndexOf(.FieldGUID)
                                                If k > -1 Then
                                                    If .FieldValue.ToString.Length > 0 Then SetPool(.FieldValue, True, listKeys(k))
                                                End If
                                            End With
                                        Next

                                        ActUsr.LastRefDate = Now
                                        ' bIpChanged collects any network-identity change.
                                        ' bMacChanged has one slot per incoming IP/MAC entry and
                                        ' bMacChangedOLD one per live entry. Each slot is set True
                                        ' when its entry finds a partner with the same GUID, which
                                        ' later decides what is added or removed.
                                        Dim bIpChanged As Boolean = False
                                        Dim bMacChanged(NewUsr.Autorize.IP_MAC.Count - 1) As Boolean
                                        Dim bMacChangedOLD(ActUsr.Autorize.IP_MAC.Count - 1) As Boolean
                                        ' Every incoming entry is compared with the live entries
                                        ' by GUID. Exit For stops at the first live match, so each
                                        ' incoming entry updates at most one live entry.
                                        For ipc As Integer = 0 To NewUsr.Autorize.IP_MAC.Count - 1
                                            For ipc2 As Integer = 0 To .Autorize.IP_MAC.Count - 1
                                                With .Autorize.IP_MAC(ipc2)
                                                    If .GUID = NewUsr.Autorize.IP_MAC(ipc).GUID Then
                                                        bMacChanged(ipc) = True
                                                        bMacChangedOLD(ipc2) = True
                                                        .Comment = NewUsr.Autorize.IP_MAC(ipc).Comment
                                                        .IsWhiteIP = NewUsr.Autorize.IP_MAC(ipc).IsWhiteIP
                                                        ' IPs are compared by integer form first. When those
                                                        ' are equal but either side is a range, the trimmed
                                                        ' text is compared, and the new text is applied only
                                                        ' if IsCorrectIP holds; two ranges with the same
                                                        ' IP_INT but different text are caught this way.
                                                        If Not NewUsr.Autorize.IP_MAC(ipc).IP_INT = .IP_INT Then
                                                            .IP = NewUsr.Autorize.IP_MAC(ipc).IP
                                                            bIpChanged = True
                                                        Else
                                                            If NewUsr.Autorize.IP_MAC(ipc).IsRangeIP Or .IsRangeIP Then
                                                                If Not NewUsr.Autorize.IP_MAC(ipc).IP.Trim = .IP.Trim Then
                                                                    If NewUsr.Autorize.IP_MAC(ipc).IsCorrectIP Then
                                                                        .IP = NewUsr.Autorize.IP_MAC(ipc).IP
                                                                        bIpChanged = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        ' ChangeMACmakeAction is set before the MAC is
                                                        ' assigned, and a MAC change also counts as an
                                                        ' identity change.
                                                        If Not NewUsr.Autorize.IP_MAC(ipc).MAC_INT = .MAC_INT Then
                                                            .ChangeMACmakeAction = True
                                                            .MAC = NewUsr.Autorize.IP_MAC(ipc).MAC
                                                            bIpChanged = True
                                                        End If
                                                        If Not NewUsr.Autorize.IP_MAC(ipc).CallerID = .CallerID Then
                                                            .CallerID = NewUsr.Autorize.IP_MAC(ipc).CallerID
                                                            bIpChanged = True
                                                        End If
                                                        ' A change in dial-in settings marks identity
                                                        ' changed even when the entry itself is untouched.
                                                        ' The check repeats for every matched entry.
                                                        If Not NewUsr.Autorize.DialIn = ActUsr.Autorize.DialIn _
                                                            Or Not NewUsr.Autorize.DialInName = ActUsr.Autorize.DialInName Then
                                                            bIpChanged = True
                                                        End If
                                                        Dim NeedCashUpdate As Boolean = False
                                                        ' Additional credentials are compared only for
                                                        ' entries after the first in the incoming list.
                                                        ' NoAction is held True while they are assigned and
                                                        ' set False again for every entry.
                                                        If ipc > 0 Then
                                                            If Not NewUsr.Autorize.IP_MAC(ipc).AdditionalCrendential.Login = .AdditionalCrendential.Login Then
                                                                .AdditionalCrendential.NoAction = True
                                                                .AdditionalCrendential.Login = NewUsr.Autorize.IP_MAC(ipc).AdditionalCrendential.Login
                                                                NeedCashUpdate = True
                                                                bIpChanged = True
                                                            End If
                                                        End If
                                                        If ipc > 0 Then
                                                            If Not NewUsr.Autorize.IP_MAC(ipc).AdditionalCrendential.Pass = .AdditionalCrendential.Pass Then
                                                                .AdditionalCrendential.NoAction = True
                                                                .AdditionalCrendential.Pass = NewUsr.Autorize.IP_MAC(ipc).AdditionalCrendential.Pass
                                                                NeedCashUpdate = True
                                                                bIpChanged = True
                                                            End If
                                                        End If
                                                        .AdditionalCrendential.NoAction = False
                                                        ' The primary login and password belong to ActUsr,
                                                        ' not to the entry. After the first matched entry
                                                        ' copies them they are equal, so later entries do
                                                        ' not flag them again. NoAction is again held True
                                                        ' around the assignments.
                                                        If Not NewUsr.Autorize.Login = ActUsr.Autorize.Login Then
                                                            ActUsr.Autorize.NoAction = True
                                                            ActUsr.Autorize.Login = NewUsr.Autorize.Login
                                                            NeedCashUpdate = True
                                                            bIpChanged = True
                                                        End If
                                                        If Not NewUsr.Autorize.Pass = ActUsr.Autorize.Pass Then
                                                            ActUsr.Autorize.NoAction = True
                                                            ActUsr.Autorize.Pass = NewUsr.Autorize.Pass
                                                            NeedCashUpdate = True
                                                            bIpChanged = True
                                                        End If
                                                        ActUsr.Autorize.NoAction = False

                                                        If Not NewUsr.Autorize.DialInName = ActUsr.Autorize.DialInName Or _
                                                            Not NewUsr.Autorize.DialIn = ActUsr.Autorize.DialIn Then
                                                            NeedCashUpdate = True
                                                        End If


                                                        ' Credentials are refreshed when the interface name
                                                        ' differs or any login, password or dial-in value
                                                        ' changed for this entry.
                                                        If Not NewUsr.Autorize.InterfaseName = ActUsr.Autorize.InterfaseName Or NeedCashUpdate Then
                                                            .RefreshCrendentials(False)
                                                        Else

                                                        End If
                                                        Exit For
                                                    End If
                                                End With
                                            Next
                                        Next
                                        ' Incoming entries with no creation date are stamped with
                                        ' the current time before any of them are added to the
                                        ' live list.
                                        For iac As Integer = NewUsr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            If NewUsr.Autorize.IP_MAC(iac).CreationDate = Nothing Then
                                                NewUsr.Autorize.IP_MAC(iac).CreationDate = Now
                                            End If
                                        Next
                                        ActUsr.LastRefDate = Now
                                        ' Incoming entries that matched nothing are new. They are
                                        ' re-parented, their address lists are refreshed, and they
                                        ' are appended to the live list.
                                        For i As Integer = 0 To bMacChanged.Length - 1
                                            If bMacChanged(i) = False Then
                                                'Add
                                                Dim Adder = NewUsr.Autorize.IP_MAC(i)
                                                Adder.Parent = ActUsr
                                                Adder.RefreshAddressLists(False, False, False, False)
                                                ActUsr.Autorize.IP_MAC.Add(Adder)
                                            End If
                                        Next
                                        ActUsr.LastRefDate = Now
                                        Dim IP_MAC_Listr_R As New List(Of IP_MAC_Info)
                                        ' Unmatched live entries are collected first and removed
                                        ' afterwards. bMacChangedOLD indexes refer to original
                                        ' positions, and appended entries sit after those, so
                                        ' indexing stays valid until removal starts.
                                        For i As Integer = 0 To bMacChangedOLD.Length - 1
                                            If bMacChangedOLD(i) = False Then
                                                Dim Remover = ActUsr.Autorize.IP_MAC(i)
                                                ' Each entry is disposed once while still in the
                                                ' list, with the second argument True, and again
                                                ' after removal with it False.
                                                Remover.Dispose(0, True, False, True)
                                                IP_MAC_Listr_R.Add(Remover)
                                            End If
                                        Next
                                        For i As Integer = IP_MAC_Listr_R.Count - 1 To 0 Step -1
                                            ActUsr.Autorize.IP_MAC.Remove(IP_MAC_Listr_R(i))
                                            IP_MAC_Listr_R(i).Dispose(0, False, False, True)
                                        Next
                                        ActUsr.LastRefDate = Now
                                        ' After an identity change, the previous identity from the
                                        ' OldUsr snapshot is cleared from RADIUS and removed from
                                        ' Skat under the old tariff's name. The incoming user is
                                        ' then inserted or updated, and a NetIdent trigger is
                                        ' queued for the live user.
                                        If bIpChanged Then
                                            ClearUserInRADIUS(OldUsr)
                                            InsertUserToRADIUS(NewUsr)
                                            RemoveUserFromSkat(OldUsr, OldUsr.Billing.Tarif.SKAT_DPI_Name)
                                            UpdateUserInSkat(NewUsr)
                                            MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(ActUsr, Settings.TriggerAction.NetIdent, Nothing))
                                        End If
                                        ' Start and stop dates are taken from the live Autorize.
                                        ' LastDaysAddInitiator holds the cashier GUID while the
                                        ' date fields are assigned and is reset to 0 afterwards.
                                        NewUsr.Autorize.LastDaysAddInitiator = CIND.GUID
                                        NewUsr.Autorize._StartDate = .Autorize._StartDate
                                        NewUsr.Autorize.Date1 = NewUsr.Autorize.Date1
                                        NewUsr.Autorize.LastDaysAddInitiator = CIND.GUID
                                        NewUsr.Autorize._StopDate = .Autorize._StopDate
                                        NewUsr.Autorize.Date2 = NewUsr.Autorize.Date2
                                        NewUsr.Autorize.LastDaysAddInitiator = 0
                                        ' The incoming Autorize takes the already-merged live
                                        ' IP/MAC list and then replaces the live Autorize as a
                                        ' whole. Login, password and dial-in settings therefore
                                        ' end up as the client sent them.
                                        NewUsr.Autorize.IP_MAC = ActUsr.Autorize.IP_MAC
                                        .Autorize = NewUsr.Autorize
                                        ' The stop date is evaluated against the current time only
                                        ' after the new dates are in place.
                                        ProcessStopDate(ActUsr, Now)
                                        ActUsr.LastRefDate = Now
                                        ' Toponyms are reloaded before the address is rebuilt from
                                        ' its components.
                                        ReadToponyms(Nothing, False)
                                        GetAddressFromComponents(ActUsr, True, True)
                                        ActUsr.LastRefDate = Now
                                        ' The merged user is persisted, and only then is
                                        ' NoWaitCash cleared.
                                        UpdateUserInDB(ActUsr, False, Nothing, False, True)
                                        ActUsr.Billing.NoWaitCash = False
                                        ' last_users gets one row keyed so a duplicate key updates
                                        ' it. Only the client name is escaped. The row stores
                                        ' shortguid 0, the cashier GUID and the current Unix time.
                                        AddToSQLStack("INSERT INTO `last_users` (`user_login`, `shortguid`, `creator_id`, `actiontime`) VALUES ('" & EscapeString(NewUsr.Autorize.Client) & "',0," & CIND.GUID & "," & DateToUNIXtime(Now) & ") ON DUPLICATE KEY UPDATE `user_login` = VALUES(`user_login`), `shortguid` = 0, `creator_id` = VALUES(`creator_id`), `actiontime` = VALUES(`actiontime`);", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                        Dim rnd As Single = (Now - dtStart).TotalSeconds
                                        ' The edit is logged as a cashier action, and the terminal
                                        ' gets WAITER with the waiter id and True.
                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, NewUsr.Autorize.ShortGUID, 0, ActUsr.Autorize.Client, "", "")
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)

                                    Else
                                        ' On this path the live user is looked up again by element
                                        ' 2. If none is found, WAITER_BAD with a fixed text is
                                        ' sent and the method returns before the common
                                        ' post-processing.
                                        ActUsr = FindIndexCore.FindUSRindex2(MyCommand(2), Nothing, False)
                                        If IsNothing(ActUsr) Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"}, False)
                                            Exit Sub
                                        Else
                                            Dim NewTarif As TarifInfo = FindIndexCore.FindTarifIndex(MyCommand(8), False, Nothing)
                                            Dim NewGroup As GroupInfo = FindIndexCore.FindGroupIndex(MyCommand(9))
                                            Dim FoundUsrByName As User = Nothing
                                            Dim FoundUsrByLogin As User = Nothing
                                            ' Uniqueness scan over all other users: a login
                                            ' matches when the upper-cased element 4 equals
                                            ' LoginUP, and a client name matches when element 3 is
                                            ' exactly equal. The scan stops at the first hit of
                                            ' either kind.
                                            Dim NewLoginUP As String = MyCommand(4).ToUpper
                                            For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                                Dim trustedusr = UsersArray(i)
                                                If Not trustedusr.Autorize.ShortGUID = ActUsr.Autorize.ShortGUID Then
                                                    If trustedusr.Autorize.LoginUP = NewLoginUP Then
                                                        FoundUsrByLogin = trustedusr
                                                        Exit For
                                                    End If
                                                    If trustedusr.Autorize.Client = MyCommand(3) Then
                                                        FoundUsrByName = trustedusr
                                                        Exit For
                                                    End If
                                                End If

                                            Next
                                            ' Group and tariff are applied from command elements 8
                                            ' and 7 only when neither a name nor a login clash was
                                            ' found, and before the IP check below.
                                            If IsNothing(FoundUsrByName) And IsNothing(FoundUsrByLogin) Then
                                                If Not ActUsr.Billing.Tarif.NameUP = MyCommand(7).ToUpper Then ActUsr.Billing.ChangeTariffInitiator = CIND.GUID
                                                ActUsr.Billing.SetGroup(MyCommand(8), False, False, True)
                                                ActUsr.Billing.SetTarif(MyCommand(7), False, False, False, False, False, False, False, False, True, False, False)
                                            End If
                                            ' A clash is reported through the Strings(1178)
                                            ' template formatted with the clashing field's label,
                                            ' and nothing else is changed.
                                            If Not IsNothing(FoundUsrByName) Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1178), "ClientName")}, False)
                                                Exit Sub
                                            ElseIf Not IsNothing(FoundUsrByLogin) Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1178), "ClientLogin")}, False)
                                                Exit Sub
                                            Else
                                                ' For every connection the user is linked to, any
                                                ' other user found on the IP in element 6 causes a
                                                ' WAITER_BAD reply and an early return.
                                                For itikext2 As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    If ActUsr.Billing.LinkedToTik2(itikext2, False) Then
                                                        Dim TrustedUsersList = FindIndexCore.FindUsersFromIP(MyCommand(6), itikext2, -1)

                                                        For i As Integer = 0 To TrustedUsersList.Count - 1
                                                            With TrustedUsersList(i)
                                                                If Not .Autorize.ShortGUID = ActUsr.Autorize.ShortGUID Then
                                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1178), "IP")}, False)
                                                                    Exit Sub
                                                                End If
                                                            End With
                                                        Next
                                                    End If
                                                Next
                                            End If
                                            ' The flat fields go straight onto the live user, with
                                            ' IP and MAC written to the first IP/MAC entry, which
                                            ' must therefore exist.
                                            ActUsr.Autorize.Client = MyCommand(3)
                                            ActUsr.Autorize.Login = MyCommand(4)
                                            ActUsr.Autorize.Pass = MyCommand(5)
                                            ActUsr.Autorize.IP_MAC(0).IP = MyCommand(6)
                                            ActUsr.Autorize.IP_MAC(0).MAC = MyCommand(7)
                                            ' This path logs under the CashierAPI initiator type,
                                            ' using the short GUID of the parsed user.
                                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, NewUsr.Autorize.ShortGUID, 0, ActUsr.Autorize.Client, "", "")
                                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                                        End If
                                    End If


                                    ' Both paths end here. The negative- and positive-balance day
                                    ' lists are copied into new lists before being handed to the
                                    ' fee check.
                                    Dim cldaylimits As New List(Of Date)
                                    Dim cmdaylimits As New List(Of Date)

                                    cldaylimits.AddRange(ActUsr.Billing.DaysInLastMonthWithNegativeBallance2)
                                    cmdaylimits.AddRange(ActUsr.Billing.DaysInLastMonthWithPositiveBallance2)

                                    BG_Fee.CheckTariffFeeExist(ActUsr, cldaylimits, cmdaylimits, False, False, Date.MinValue, Nothing, False, False)
                                    ' Recommendations and speed limits are flagged for
                                    ' recomputation, an Edited trigger with four True flags is
                                    ' queued, and the user is pushed remotely.
                                    ActUsr.Billing.NeedToUpdateRecomendations = True
                                    ActUsr.Billing.NeedToUpdateSpeedLimits = True
                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(ActUsr, Settings.TriggerAction.Edited, New Object() {True, True, True, True}))
                                    UpdateUserInREMOTE(ActUsr, Nothing, -1)
                                End With

                            Else
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    ' The refusal text is the Strings(1125) template formatted
                                    ' with the cashier's login.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                                End If
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception is logged and reported to the terminal as WAITER_BAD carrying the
            ' message and the stack trace, keyed by element 1.
            ErrorToLog(ex, "", False, False, False)
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

End Module
End Namespace
