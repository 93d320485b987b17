' Builds the final User record from an AddUsr editing form, for one new user (IND = -1), one
' existing user, or a bulk edit (sender.ManyUsers). Where a control's ForeColor is DarkGray, or a
' bulk-edit panel's Tag is set, the value stored in UsersArray(IND) is kept instead of the
' control's value. The steps run in a fixed order: dates and flags, access entries and
' authorization, WAN and money account, tariff and group, speed limits and time grid, traffic
' limits, personal info with stock-type custom fields, then IP cleanup and a last_users row. Stock
' changes go out as SQL through AddToSQLStack, and service commands go to SVC_Connector.CMD_Stack.
' Errors are logged, and sender.BreakAction tells the caller to stop.
Imports System.IO.Compression
Imports System.Runtime
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Text
Imports MySqlConnector
Partial Module Core

    ''' <summary>
    ''' Changes U in place and returns it. When IND &gt; -1 it must index the matching entry in
    ''' UsersArray, because many branches read UsersArray(IND) directly. This is true whenever a
    ''' DarkGray control or a bulk-edit panel Tag sends them to the stored value. Callers check
    ''' sender.BreakAction, not the return value, to find out whether the save was cancelled or
    ''' failed.
    ''' </summary>
    Friend Function AddUsr_GetUserInfo(sender As AddUsr, U As User, IND As Integer) As User
        ' Every path, including the catch, returns U. After a failure or a cancelled confirmation,
        ' U may already hold some of the new values.
        Try
            'Чтоб не стопорило от подбора шаблона
            If IsNothing(U) = False Then

                ' A locked user edited by a cashier without Administration permission comes back
                ' untouched. A Nothing U skips this check.
                If CheckPermission(CashierPermission.Administration) = False Then

                    If sender.Locked.Checked = True Then Return U

                End If


            End If
            ' tt and tt2 collect the start and end date strings passed to AutorizeSettings.
            ' _locked stays False unless one of the access branches below sets it.
            Dim tt As String = ""
            Dim tt2 As String = ""
            Dim _locked As Boolean = False
            ' In bulk edit the typed dates are used only when ManyUsersDatesPanel.Tag is False. A
            ' True Tag keeps each user's own stored dates.
            If sender.ManyUsers = True Then
                If sender.ManyUsersDatesPanel.Tag = False Then
                    tt = sender.DataText1.Text
                    tt2 = sender.DataText2.Text
                Else
                    tt = U.Autorize.Date1
                    tt2 = U.Autorize.Date2
                End If
            Else

                ' For a single user, a disabled DatesPanel means the stored dates are kept.
                If sender.DatesPanel.Enabled = True Then
                    tt = sender.DataText1.Text
                    tt2 = sender.DataText2.Text
                Else
                    tt = U.Autorize.Date1
                    tt2 = U.Autorize.Date2
                End If
            End If

            Dim tt4 As String
            ' A DarkGray priority box takes the stored priority from UsersArray(IND), so this path
            ' needs an existing user. tt4 is only applied much later, to U.Billing.Priority.
            If sender.PriorityBOX.ForeColor = Color.DarkGray Then
                tt4 = UsersArray(IND).Billing.Priority
            Else
                tt4 = sender.PriorityBOX.Text
            End If


            ' Text that is present but not a date, such as "abc", falls back to the stored date.
            ' An empty box passes through as an empty string, so empty date text is saved as
            ' empty.
            If sender.DataText1.Text.Length > 0 And IsDate(sender.DataText1.Text) = False Then
                tt = U.Autorize.Date1
            End If
            If sender.DataText2.Text.Length > 0 And IsDate(sender.DataText2.Text) = False Then
                tt2 = U.Autorize.Date2
            End If

            ' Starts from the stored dial-in name. Any non-DarkGray entry replaces it, lowercased
            ' before the PPP_Auth lookup below.
            Dim DialInName As String = U.Autorize.DialInName

            If sender.DialIn_.ForeColor <> Color.DarkGray Then DialInName = sender.DialIn_.Text.ToLower

            Dim _UserEnabled As Boolean
            ' A single user always takes the OnOff checkbox. In bulk edit the checkbox applies
            ' only if it was actually toggled (OnOffChanged); otherwise each user keeps its own
            ' Enabled flag.
            If sender.ManyUsers = False Or sender.OnOffChanged = True Then
                _UserEnabled = sender.OnOff.Checked
            Else
                _UserEnabled = U.Autorize.Enabled
            End If

            ' With SyncToTI on and TISyncDirection False, users flagged TIUser are forced to
            ' enabled, whatever the checkbox says.
            If MyParams.BillParams.TISyncDirection = False And MyParams.BillParams.SyncToTI = True Then
                If U.Billing.TIUser = True Then
                    _UserEnabled = True
                End If
            End If

            ' With UserFrame enabled, the access-entry list is rebuilt from the form. Otherwise
            ' the else branch keeps the stored list, and for a new user it creates one entry.
            If sender.UserFrame.Enabled = True Then


                ' A MAC flagged with Bad_Data_Color is blanked in the control itself, so both the
                ' entry list and the MAC argument below see an empty string.
                If sender.MacText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then sender.MacText.Text = ""


                ' These ten lists run in parallel: index 0 is the primary entry from the main form
                ' fields, and index 1 onward comes from the sender.Additional* collections. The
                ' loops below index them all with the same i2, so the Additional collections must
                ' line up.
                Dim ipamd As New List(Of String)
                Dim commenta As New List(Of String)
                Dim maca As New List(Of String)
                Dim logina As New List(Of String)
                Dim passa As New List(Of String)
                Dim datea As New List(Of DateTime)
                Dim inda As New List(Of Integer)
                Dim guida As New List(Of Long)
                Dim IsWhitea As New List(Of Boolean)
                Dim callerIDsa As New List(Of String)

                ipamd.Add(sender.IpText.Text)
                ipamd.AddRange(sender.AddintionalIP)
                maca.Add(sender.MacText.Text)
                maca.AddRange(sender.AddintionalMAC)
                commenta.Add(sender.IP_Comment)
                commenta.AddRange(sender.AddintionalComments)
                ' The primary entry gets DateTime.MinValue as its creation date, plus placeholder
                ' login, password and account index. The extra entries' values are appended after
                ' these placeholders so positions stay aligned.
                datea.Add(DateTime.MinValue)
                datea.AddRange(sender.AddintionalCreationDate)
                logina.Add("")
                passa.Add("")
                inda.Add(0)
                inda.AddRange(sender.Acc_Indixes)
                ' Logins and passwords are added after the index 0 placeholders, so logina(i2)
                ' belongs to ipamd(i2).
                logina.AddRange(sender.AddintionalLogins)
                passa.AddRange(sender.AddintionalPasss)
                ' For an existing user the primary row carries the GUID of the first stored entry,
                ' so it matches that entry below. A new user uses 0.
                guida.Add(If(IND > -1, UsersArray(IND).Autorize.IP_MAC(0).GUID, 0))
                guida.AddRange(sender.AdditionalGUIDs)
                ' A DarkGray white-IP box keeps the flag of the first stored entry, which again
                ' needs IND > -1.
                IsWhitea.Add(If(sender.IsWhiteIP.ForeColor = Color.DarkGray, UsersArray(IND).Autorize.IP_MAC(0).IsWhiteIP, sender.IsWhiteIP.Checked))
                IsWhitea.AddRange(sender.AdditionalIsWhiteIPs)
                callerIDsa.Add(sender.CallerID.Text)
                callerIDsa.AddRange(sender.AdditionalIsCallerIDs)
                ' In this branch the lock state always comes from the checkbox. Only the
                ' collapsed-frame branch honours LockedChanged.
                _locked = sender.Locked.Checked
                Dim ipma2 As List(Of Settings.IP_MAC_Info)
                ' ipma2 refers to the same List object held in UsersArray(IND).Autorize.IP_MAC.
                ' The removals and edits below therefore change the stored user's list directly,
                ' not a copy.
                If IND > -1 Then
                    ipma2 = UsersArray(IND).Autorize.IP_MAC
                    ' Walks backwards so RemoveAt does not shift indexes still to be visited. It
                    ' drops every stored entry whose GUID is absent from the form. Example: stored
                    ' GUIDs 5, 7, 9 and form GUIDs 5, 9 leave 7 removed.
                    For i = ipma2.Count - 1 To 0 Step -1
                        Dim ff As Boolean = False
                        For i2 = 0 To guida.Count - 1
                            If guida(i2) = ipma2(i).GUID Then
                                ff = True
                                Exit For
                            End If
                        Next
                        If ff = False Then
                            ipma2.RemoveAt(i)
                        End If
                    Next
                    ' Each form row is matched to a stored entry by GUID. A match is updated in
                    ' place; a row with GUID 0 or an unknown GUID becomes a new entry appended to
                    ' the list.
                    For i2 = 0 To ipamd.Count - 1

                        Dim findIP As Settings.IP_MAC_Info = FindIndexCore.FindIPIndexFromGUID(UsersArray(IND), guida(i2))
                        If IsNothing(findIP) = False Then
                            ' The index comes from the stored IP_MAC list. Because that is the
                            ' same object as ipma2, after the removals above ind34 is valid in
                            ' ipma2 too.
                            Dim ind34 As Integer = UsersArray(IND).Autorize.IP_MAC.IndexOf(findIP)

                            ipma2(ind34).Acc_index = inda(i2)
                            ' The login and password are set only when that row has a login, so a
                            ' shorter AddintionalLogins list leaves later entries' credentials
                            ' unchanged.
                            If logina.Count > i2 Then
                                ipma2(ind34).AdditionalCrendential.Login = logina(i2)
                                ipma2(ind34).AdditionalCrendential.Pass = passa(i2)
                            End If
                            ipma2(ind34).CreationDate = datea(i2)
                            ipma2(ind34).IP = ipamd(i2)
                            ipma2(ind34).MAC = maca(i2)
                            ipma2(ind34).Comment = commenta(i2)
                            ipma2(ind34).IsWhiteIP = IsWhitea(i2)
                            ipma2(ind34).CallerID = callerIDsa(i2)
                        Else

                            ' New entries get 0 in the numeric constructor slots. Their account
                            ' index is set through the initializer, and the remaining per-row
                            ' values are assigned right after.
                            Dim newIP As New Settings.IP_MAC_Info(ipamd(i2), maca(i2), 0, commenta(i2), 0, U) With {.Acc_index = inda(i2)}

                            If logina.Count > i2 Then
                                newIP.AdditionalCrendential.Login = logina(i2)
                                newIP.AdditionalCrendential.Pass = passa(i2)
                            End If

                            newIP.CreationDate = datea(i2)
                            newIP.IsWhiteIP = IsWhitea(i2)
                            newIP.CallerID = callerIDsa(i2)
                            ipma2.Add(newIP)
                        End If
                    Next
                Else
                    ' A new user has no stored list, so every form row becomes a fresh entry in
                    ' the order shown.
                    ipma2 = New List(Of Settings.IP_MAC_Info)
                    For i2 = 0 To ipamd.Count - 1
                        Dim newIP As New Settings.IP_MAC_Info(ipamd(i2), maca(i2), 0, commenta(i2), 0, U) With {.Acc_index = inda(i2)}

                        If logina.Count > i2 Then
                            newIP.AdditionalCrendential.Login = logina(i2)
                            newIP.AdditionalCrendential.Pass = passa(i2)
                        End If

                        newIP.CreationDate = datea(i2)
                        newIP.IsWhiteIP = IsWhitea(i2)
                        newIP.CallerID = callerIDsa(i2)
                        ipma2.Add(newIP)
                    Next
                End If
                ' The dial-in value defaults to Strings(372). It becomes the matching PPP_Auth
                ' item when DialInName is listed there; otherwise "any" when the third DialIn_
                ' option is selected.
                Dim dad As String = Strings(372)

                Dim ppp_index As Integer = PPP_Auth.IndexOf(DialInName)
                If ppp_index > -1 Then
                    dad = PPP_Auth.Item(ppp_index)
                ElseIf sender.DialIn_.SelectedIndex = 2 Then
                    dad = "any"
                End If

                ' Name and login are trimmed of spaces only, not tabs, and the password is saved
                ' as typed. The MAC argument is empty when MacText is disabled. An existing user
                ' keeps its ShortGUID, while a new user takes sender.GUIDforNewUser.
                Dim ddc2 As New User.AutorizeSettings(sender.NameText.Text.Trim(CType(" ", Char)), sender.LoginText.Text.Trim(CType(" ", Char)), sender.PassText.Text, ipma2, If(sender.MacText.Enabled = False, "", sender.MacText.Text), tt, tt2, _UserEnabled, dad, If(IND > -1, UsersArray(IND).Autorize.ShortGUID, sender.GUIDforNewUser), U)
                ' ShortGUID2 carries over for existing users. A new user starts at 0.
                ddc2.ShortGUID2 = If(IND > -1, UsersArray(IND).Autorize.ShortGUID2, 0)
                ' The second DialIn_ option marks the entry as HotSpot in addition to whatever dad
                ' holds.
                If sender.DialIn_.SelectedIndex = 1 Then ddc2.HotSpot = True

                ddc2.PrevIP = U.Autorize.PrevIP
                ddc2.InterfaseName = sender.Interfaces.Text
                ' The old Date2 must be compared before U.Autorize is replaced on the next lines.
                ' Any change to the end date clears NoSendSMMore.
                If U.Autorize.Date2 <> ddc2.Date2 Then
                    U.Billing.NoSendSMMore = False
                End If
                U.Autorize = ddc2
                U.Billing.UseTimeBilling = sender.TimeCheck.Checked
            Else
                ' The access frame is disabled here. Existing users keep their stored entry list
                ' untouched, and only a new user gets one entry built from IpText and MacText.
                Dim ipm2 As New List(Of String)
                Dim macs As New List(Of String)
                Dim comm0 As New List(Of String)
                Dim loging As New List(Of String)
                Dim passg As New List(Of String)
                Dim ipma2 As List(Of Settings.IP_MAC_Info)
                If IND > -1 Then
                    ipma2 = UsersArray(IND).Autorize.IP_MAC
                    ' The lock state follows the checkbox only when the user changed it. Otherwise
                    ' the stored Billing.Locked is kept.
                    If sender.LockedChanged = True Then
                        _locked = sender.Locked.Checked
                    Else
                        _locked = UsersArray(IND).Billing.Locked
                    End If
                Else
                    ipma2 = New List(Of Settings.IP_MAC_Info)
                    ipm2.Add(sender.IpText.Text)
                    macs.Add(sender.MacText.Text)
                    comm0.Add(sender.IP_Comment)
                    loging.Add("")
                    passg.Add("")
                    ' ipm2 holds exactly one item here, so this loop runs once. Unlike the frame
                    ' branch, the third constructor slot gets ConvertIPtoINT of the address.
                    For i = 0 To ipm2.Count - 1
                        Dim dd As New Settings.IP_MAC_Info(ipm2(i), macs(i), ConvertIPtoINT(ipm2(i)), comm0(i), 0, U)
                        dd.AdditionalCrendential.Login = loging(i)
                        dd.AdditionalCrendential.Pass = passg(i)
                        ipma2.Add(dd)
                    Next

                End If

                ' Same dial-in resolution as in the frame branch: a PPP_Auth match wins, then
                ' "any" for the third option, else Strings(372).
                Dim dad As String = Strings(372)

                Dim ppp_index As Integer = PPP_Auth.IndexOf(DialInName)
                If ppp_index > -1 Then
                    dad = PPP_Auth.Item(ppp_index)
                ElseIf sender.DialIn_.SelectedIndex = 2 Then
                    dad = "any"
                End If

                ' Client, login and password come from U itself, not from the form, because the
                ' frame was not editable. ipma2(0).MAC requires the list to hold at least one
                ' entry.
                Dim ddc2 As New User.AutorizeSettings(U.Autorize.Client.Trim(CType(" ", Char)), U.Autorize.Login.Trim(CType(" ", Char)), U.Autorize.Pass, ipma2, ipma2(0).MAC, tt, tt2, _UserEnabled, dad, If(IND > -1, UsersArray(IND).Autorize.ShortGUID, sender.GUIDforNewUser), U)
                ddc2.ShortGUID2 = If(IND > -1, UsersArray(IND).Autorize.ShortGUID2, 0)
                If sender.DialIn_.SelectedIndex = 1 Then ddc2.HotSpot = True
                ' A DarkGray interface box keeps the stored interface name. That path reads
                ' UsersArray(IND), so it needs an existing user.
                ddc2.InterfaseName = If(sender.Interfaces.ForeColor = Color.DarkGray, UsersArray(IND).Autorize.InterfaseName, sender.Interfaces.Text)
                ' TIUser accounts always get DialIn cleared in this branch.
                If U.Billing.TIUser = True Then ddc2.DialIn = False

                ddc2.PrevIP = U.Autorize.PrevIP
                ' As in the frame branch, a changed Date2 clears NoSendSMMore. The comparison runs
                ' before U.Autorize is replaced.
                If U.Autorize.Date2 <> ddc2.Date2 Then
                    U.Billing.NoSendSMMore = False
                End If
                ' A DarkGray dial-in control restores the stored DialInName, DialIn and HotSpot.
                ' This overrides both the dad value and the HotSpot flag set a few lines above.
                If IND > -1 Then
                    If sender.DialIn_.ForeColor = Color.DarkGray Then
                        ddc2.DialInName = UsersArray(IND).Autorize.DialInName
                        ddc2.DialIn = UsersArray(IND).Autorize.DialIn
                        ddc2.HotSpot = UsersArray(IND).Autorize.HotSpot
                    End If
                End If

                U.Autorize = ddc2

            End If
            ' IgnoreARP_IP is set on every save, whichever branch built the authorization.
            U.Autorize.IgnoreARP_IP = True
            ' WAN option 0 clears the interface and sets NoBalanceThisUser. Option 1 clears the
            ' interface and clears the flag. Any later option saves the selected text as the
            ' interface and clears the flag.
            If sender.WAN_Interfaces.SelectedIndex = 0 Then
                U.Billing.WAN_Interface = ""
                U.Billing.NoBalanceThisUser = True
            ElseIf sender.WAN_Interfaces.SelectedIndex = 1 Then
                U.Billing.NoBalanceThisUser = False
                U.Billing.WAN_Interface = ""
            Else
                U.Billing.NoBalanceThisUser = False
                U.Billing.WAN_Interface = sender.WAN_Interfaces.Text
            End If

            Dim CurMonthTraf As Decimal = 0
            Dim FeeDate As Date = Nothing
            Dim CurDayTraffic As Decimal = 0
            Dim timeStopTrafics As DateTime = Nothing
            Dim timeStartTrafic As DateTime = Nothing
            Dim timeStartDay As DateTime = Nothing
            ' Counters and start dates are read from the stored user so they can be carried into
            ' the rebuilt limit objects. For a new user they stay at Nothing.
            If IND > -1 Then

                'Текущий месячный трафик
                CurMonthTraf = UsersArray(IND).MonthTrafLimits.CurMonthTraffic
                ' Missing start dates are written back to the stored UsersArray entry as Today, so
                ' the stored user is changed even if the save is later cancelled.
                If UsersArray(IND).MonthTrafLimits.CurMonthStart = Nothing Then UsersArray(IND).MonthTrafLimits.CurMonthStart = Today
                If UsersArray(IND).Billing.FeeDate = Nothing Then UsersArray(IND).Billing.FeeDate = Today

                timeStartTrafic = UsersArray(IND).MonthTrafLimits.CurMonthStart
                FeeDate = UsersArray(IND).Billing.FeeDate
                timeStopTrafics = UsersArray(IND).Billing.DelayedPayStartIn


                'Текущий дневной трафик
                CurDayTraffic = UsersArray(IND).DayTrafLimits.CurDayTraffic
                ' Same Today default for the day-traffic start, again written to the stored entry.
                If UsersArray(IND).DayTrafLimits.CurDayStart = Nothing Then UsersArray(IND).DayTrafLimits.CurDayStart = Today

                timeStartDay = UsersArray(IND).DayTrafLimits.CurDayStart
            End If


            'Устанавливаемая скорость и приоритет
            Dim Rxx As Long = U.Billing.SetRx
            ' The current SetRx and SetTx are captured here and written back after the tariff and
            ' group calls. Whatever SetTarif or SetGroup do to them, the values from before this
            ' method end up in U.
            Dim Txx As Long = U.Billing.SetTx

            ' Fields flagged with Bad_Data_Color are reset to "0" in the controls. The values read
            ' later then parse as numbers, and the form shows the zero.
            If sender.RxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then sender.RxText.Text = "0"
            If sender.TxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then sender.TxText.Text = "0"
            If sender.BurstProz.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then sender.BurstProz.Text = "0"
            If sender.BurstTime.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then sender.BurstTime.Text = "0"

            Dim SpentMoney_ As Double = U.Billing.SpentMoney

            ' The account is looked up by its display name. A DarkGray box keeps U's stored
            ' account, and a name that matches no account saves 0.
            Dim MNA As Settings.MoneyAccountInfo = FindIndexCore.FindMoneyAccountFromName(sender.MoneyAccountsBOX.Text)
            Dim MoneyAccount_ As Long
            If sender.MoneyAccountsBOX.ForeColor = Color.DarkGray Then
                MoneyAccount_ = U.Billing.MoneyAccount
            Else

                MoneyAccount_ = If(IsNothing(MNA) = False, MNA.GUID, 0)
            End If
            U.Billing.MoneyAccount = MoneyAccount_
            Dim tarif_name As String = ""

            ' The tariff name follows the same rule as other fields: DarkGray on an existing user
            ' keeps the stored tariff, otherwise the box text. A new user always uses the box
            ' text.
            If IND > -1 Then
                If sender.TarifsBOX.ForeColor = Color.DarkGray Then
                    tarif_name = UsersArray(IND).Billing.Tarif.Name
                Else
                    tarif_name = sender.TarifsBOX.Text
                End If
            Else
                tarif_name = sender.TarifsBOX.Text
            End If

            Dim Tar2 As Settings.TarifInfo = FindIndexCore.FindTarifIndex(tarif_name, True, Nothing)

            'Установка тарифа
            If U.Billing.Tarif.Name <> tarif_name And sender.Tag = 1 Then
                ' Only when the tariff name actually changes and sender.Tag is 1 does the code ask
                ' for confirmation when moving into or out of an archived tariff. Cancel sets
                ' BreakAction and returns U with the changes made so far.
                If IsNothing(Tar2) = False Then
                    If Tar2.Archive = True And U.Billing.Tarif.Archive = False Then
                        Dim OKres As Boolean = GetYesOrNo(Strings(1045), "", MsgBoxStyle.OkCancel, -1, False, DialogResult.OK)

                        If OKres = False Then
                            sender.BreakAction = True
                            Return U
                        End If

                    ElseIf Tar2.Archive = False And U.Billing.Tarif.Archive = True Then
                        Dim OKres As Boolean = GetYesOrNo(Strings(1046), "", MsgBoxStyle.OkCancel, -1, False, DialogResult.OK)

                        If OKres = False Then
                            sender.BreakAction = True
                            Return U
                        End If
                        ' Moving from an archived tariff to an active one stamps LastActiveTime2
                        ' with the current time.
                        U.ActiveState.LastActiveTime2 = Now


                    End If
                End If
                ' A tariff change under sender.Tag 1 drops any scheduled next tariff and marks the
                ' new tariff as activated now.
                U.Billing.NextTarif = 0
                U.Billing.CurrTarifActivated = Now
                U.Billing.NextTarifChangeDate = Nothing
            End If
            ' AdminsTarifChanged is set on every save, even when the tariff name did not change.
            U.Billing.AdminsTarifChanged = True


            ' NoPayWithSetTarif is True only while SetTarif runs for a new user. It is reset right
            ' after, so later tariff changes on U behave normally.
            U.Billing.NoPayWithSetTarif = If(IND = -1, True, False)
            U.Billing.SetTarif(tarif_name)
            U.Billing.NoPayWithSetTarif = False
            ' A new user's balance starts at the tariff's DefaultBallance, trimmed to 2 digits.
            ' Existing balances are never touched here.
            If IsNothing(Tar2) = False Then
                If IND = -1 Then
                    U.Billing.Money = TrimDigit(Tar2.DefaultBallance, 2)
                End If
            End If


            Dim Group2 As String = ""

            ' Besides the group name, an existing user keeps its MTstatusON flag and all Prev*
            ' speed and burst values. These are copied from UsersArray(IND), not taken from the
            ' form.
            If IND > -1 Then
                If sender.GroupsBOX.ForeColor = Color.DarkGray Then
                    Group2 = UsersArray(IND).Billing.Group.Name
                Else
                    Group2 = sender.GroupsBOX.Text
                End If
                U.Billing.MTstatusON = UsersArray(IND).Billing.MTstatusON
                U.Billing.PrevSetRx = UsersArray(IND).Billing.PrevSetRx
                U.Billing.PrevSetTx = UsersArray(IND).Billing.PrevSetTx
                U.Billing.PrevPriority = UsersArray(IND).Billing.PrevPriority
                U.Billing.PrevBurstProz = UsersArray(IND).Billing.PrevBurstProz
                U.Billing.PrevBurstTime = UsersArray(IND).Billing.PrevBurstTime
            Else
                Group2 = sender.GroupsBOX.Text
            End If

            U.Billing.SetGroup(Group2)

            ' The lock flag is applied after SetGroup, so the value resolved earlier is the one
            ' that remains.
            U.Billing.Locked = _locked


            Dim DataTx As String = ""
            Dim DataRx As String = ""
            ' In bulk edit, a set ManyUsersLimsPanel.Tag keeps each user's stored TopRx/TopTx.
            ' Otherwise the speed boxes, already reset to "0" when flagged bad, are used.
            If sender.ManyUsers Then
                If CBool(sender.ManyUsersLimsPanel.Tag) Then
                    DataRx = UsersArray(IND).Billing.TopRx
                    DataTx = UsersArray(IND).Billing.TopTx
                Else
                    DataRx = sender.RxText.Text
                    DataTx = sender.TxText.Text
                End If

            Else
                DataRx = sender.RxText.Text
                DataTx = sender.TxText.Text
            End If
            ' FeeDate comes from the stored user, defaulted to Today above. A new user gets
            ' Nothing.
            U.Billing.FeeDate = FeeDate
            U.Billing.TopRx = DataRx
            U.Billing.TopTx = DataTx

            U.Billing.Priority = tt4
            U.Billing.BurstProz = sender.BurstProz.Text
            ' A burst time of 59 or less is saved as entered. A larger value, such as 75, is
            ' replaced by User_TxCurrSpeed.
            U.Billing.BurstTime = If(sender.BurstTime.Text <= 59, sender.BurstTime.Text, User_TxCurrSpeed)


            U.Billing.SetRx = Rxx
            U.Billing.SetTx = Txx

            ' NeedToReSetLimits is raised on every save, so the limits are set again later from
            ' the values above.
            U.Billing.NeedToReSetLimits = True


            ' A form with Tag 0 sets NoSendSMMore, overriding the clearing done after a Date2
            ' change.
            If sender.Tag = 0 Then U.Billing.NoSendSMMore = True

            ' In bulk edit, the time grid is rebuilt only when ManyUsersTimeLimsPanel.Tag is
            ' False. A True Tag copies the stored TimeBilling object from UsersArray(IND).
            If sender.ManyUsers Then
                If sender.ManyUsersTimeLimsPanel.Tag = False Then
                    ' Both grids are sized 7 by 24 (indexes 0 to 6 and 0 to 23). They are then
                    ' filled with TopTx/TopRx, so every slot starts at the base limit before
                    ' GetTimeBilling applies sender.TimeList.
                    ReDim U.Billing.TimeBilling.TopTx24h(6, 23)
                    ReDim U.Billing.TimeBilling.TopRx24h(6, 23)
                    For q = 0 To User_Cash
                        For qq As Integer = 0 To 6
                            U.Billing.TimeBilling.TopTx24h(qq, q) = U.Billing.TopTx
                            U.Billing.TimeBilling.TopRx24h(qq, q) = U.Billing.TopRx
                        Next

                    Next

                    ' GetTimeBilling gets the prefilled grids and returns a new TimeBilling
                    ' object, which replaces the one whose arrays were just filled.
                    U.Billing.TimeBilling = BillingCore.GetTimeBilling(sender.TimeList, False, U.Billing.TimeBilling.TopRx24h, U.Billing.TimeBilling.TopTx24h, False)

                Else
                    U.Billing.TimeBilling = UsersArray(IND).Billing.TimeBilling

                End If
            Else
                ' The single-user path always rebuilds the grid, with the same prefill and the
                ' same GetTimeBilling call as in bulk edit.
                ReDim U.Billing.TimeBilling.TopTx24h(6, 23)
                ReDim U.Billing.TimeBilling.TopRx24h(6, 23)
                For q = 0 To User_Cash
                    For qq As Integer = 0 To 6
                        U.Billing.TimeBilling.TopTx24h(qq, q) = U.Billing.TopTx
                        U.Billing.TimeBilling.TopRx24h(qq, q) = U.Billing.TopRx
                    Next

                Next

                U.Billing.TimeBilling = BillingCore.GetTimeBilling(sender.TimeList, False, U.Billing.TimeBilling.TopRx24h, U.Billing.TimeBilling.TopTx24h, False)

            End If

            ' An empty DOG box makes the form run its ReadMac_Click handler before personal data
            ' is read.
            If sender.DOG.Text.Length = 0 Then sender.ReadMac_Click(sender, Nothing)

            ' When sender.ML.Tag is 1, the month limits are rebuilt from the Tag values of the
            ' controls under sender.ML. In bulk edit, a set ManyUsersLims.Tag makes them keep the
            ' stored month settings instead. Bonus values are read from UsersArray(IND), so this
            ' path needs an existing user.
            If sender.ML.Tag = 1 Then

                Dim ML_MonthLimText As String = sender.ML.MonthLimText.Tag
                Dim ML_Rx As String = sender.ML.RxText.Tag
                Dim ML_Tx As String = sender.ML.TxText.Tag
                Dim ML_Priority As String = sender.ML.PriorityText.Tag
                Dim ML_MinRx As String = sender.ML.MinRx.Tag
                Dim ML_MinTx As String = sender.ML.MinTx.Tag
                Dim ML_MinPriority As String = sender.ML.MinPriority.Tag
                Dim ML_Reset_on_1th As Boolean = sender.ML.ResetTrafficoOn1st.Tag
                Dim ML_BlockOnZero As Boolean = sender.ML.BlockOnZero.Tag

                ' The bonus values read here come from the stored DayTrafLimits, and they go into
                ' the last two MonthLimits constructor arguments.
                Dim ML_BonusDayTrafRx As Long = UsersArray(IND).DayTrafLimits.BonusDayTrafRx
                Dim ML_BonusDayTrafTx As Long = UsersArray(IND).DayTrafLimits.BonusDayTrafTx

                If sender.ManyUsers = True Then
                    If CBool(sender.ManyUsersLims.Tag) = True Then

                        ML_MonthLimText = UsersArray(IND).MonthTrafLimits.MaxMonthTraffic
                        ML_Rx = UsersArray(IND).MonthTrafLimits.StepRx
                        ML_Tx = UsersArray(IND).MonthTrafLimits.StepTx
                        ML_Priority = UsersArray(IND).MonthTrafLimits.StepPriority
                        ML_MinRx = UsersArray(IND).MonthTrafLimits.MinStepedRx
                        ML_MinTx = UsersArray(IND).MonthTrafLimits.MinStepedTx
                        ML_MinPriority = UsersArray(IND).MonthTrafLimits.MinStepedPriority
                        ML_Reset_on_1th = UsersArray(IND).MonthTrafLimits.ResetTrafficOn1stDayInMonth
                        ML_BlockOnZero = UsersArray(IND).MonthTrafLimits.BlockOnZero
                    End If
                End If
                Dim MTL As New User.MonthLimits(ML_MonthLimText, U, ML_Rx, ML_Tx, ML_Priority, ML_MinRx, ML_MinTx, ML_MinPriority, ML_BlockOnZero, ML_BonusDayTrafRx, ML_BonusDayTrafTx)

                ' The month start resolved earlier is carried over, so rebuilding the limits does
                ' not restart the month counting period.
                MTL.CurMonthStart = timeStartTrafic
                MTL.ResetTrafficOn1stDayInMonth = ML_Reset_on_1th
                U.MonthTrafLimits = MTL

            End If

            ' The Tag is checked for Nothing first because it is compared with 1 through late
            ' binding. Nothing means the day limits are left as they are.
            If IsNothing(sender.DL.Tag) = False Then
                If sender.DL.Tag = 1 Then

                    Dim DL_MonthLimText As String = sender.DL.DayLimText.Tag
                    Dim DL_Rx As String = sender.DL.RxText.Tag
                    Dim DL_Tx As String = sender.DL.TxText.Tag
                    Dim DL_Priority As String = sender.DL.PriorityText.Tag
                    Dim DL_MinRx As String = sender.DL.MinRx.Tag
                    Dim DL_MinTx As String = sender.DL.MinTx.Tag
                    Dim DL_MinPriority As String = sender.DL.MinPriority.Tag
                    Dim DL_BlockOnZero As Boolean = sender.DL.BlockOnZero.Tag


                    ' As with month limits, the bonus arguments here come from the stored
                    ' MonthTrafLimits, and the values need IND > -1.
                    Dim DL_BonusMonthTrafRx As Long = UsersArray(IND).MonthTrafLimits.BonusMonthTrafRx
                    Dim DL_BonusMonthTrafTx As Long = UsersArray(IND).MonthTrafLimits.BonusMonthTrafTx

                    ' A bulk edit with ManyUsersLims.Tag set keeps every stored day setting. This
                    ' is the same Tag that controls the month limits above.
                    If sender.ManyUsers = True Then
                        If CBool(sender.ManyUsersLims.Tag) = True Then

                            DL_MonthLimText = UsersArray(IND).DayTrafLimits.MaxDayTraffic
                            DL_Rx = UsersArray(IND).DayTrafLimits.StepRx
                            DL_Tx = UsersArray(IND).DayTrafLimits.StepTx
                            DL_Priority = UsersArray(IND).DayTrafLimits.StepPriority
                            DL_MinRx = UsersArray(IND).DayTrafLimits.MinStepedRx
                            DL_MinTx = UsersArray(IND).DayTrafLimits.MinStepedTx
                            DL_MinPriority = UsersArray(IND).DayTrafLimits.MinStepedPriority
                            DL_BlockOnZero = UsersArray(IND).DayTrafLimits.BlockOnZero
                        End If
                    End If

                    Dim DTL As New User.DayLimits(DL_MonthLimText, U, DL_Rx, DL_Tx, DL_Priority, DL_MinRx, DL_MinTx, DL_MinPriority, DL_BlockOnZero, DL_BonusMonthTrafRx, DL_BonusMonthTrafTx)
                    ' The day start resolved earlier is carried into the new object, keeping the
                    ' current day period.
                    DTL.CurDayStart = timeStartDay
                    U.DayTrafLimits = DTL


                End If
            End If


            ' Personal info and custom fields are saved only when fewer than two users are
            ' selected. In a larger bulk edit U.PersonalInfo is left as it is, though the address
            ' step after this block still runs.
            If sender.SelectedUsers.Count < 2 Then


                '***************personal******
                Dim BD1 As Date = New Date(1900, 01, 01)
                ' Birth and passport dates fall back to a fixed placeholder date when the text
                ' does not parse.
                If IsDate(sender.BornDate.Text) = True Then BD1 = sender.BornDate.Text

                Dim PassportDate_ As Date = New Date(1900, 01, 01)
                If IsDate(sender.PassportDate.Text) = True Then PassportDate_ = sender.PassportDate.Text

                Dim VAT_ As Single = MyParams.GlobalVAT
                ' The decimal separator is normalized in the control before the numeric check. A
                ' value that still fails IsNumeric keeps MyParams.GlobalVAT.
                sender.VAT.Text = sender.VAT.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)

                If IsNumeric(sender.VAT.Text) Then VAT_ = sender.VAT.Text

                Dim ZIP_CODE_ As Long = 0
                ' A ZIP code that is not numeric is saved as 0.
                If IsNumeric(sender.ZIP_CODE.Text) Then ZIP_CODE_ = sender.ZIP_CODE.Text

                ' The constructor gets every text field of the personal tab in its fixed argument
                ' order, plus U. Changing the argument order here must match PersonalInfo2's
                ' constructor.
                Dim PersInfo_ As New User.PersonalInfo2(sender.ADR.Text, sender.BornIn.Text, sender.PrimText.Text, sender.Telegram.Text, sender.REK.Text, sender.DOG.Text, sender.HomeTel.Text, sender.MobTel.Text,
                                                        BD1, sender.Principal.Text, sender.Bank.Text, sender.RS.Text, sender.KS.Text, sender.INN.Text,
                                                        sender.KPP.Text,
                                                        sender.BIK.Text, sender.OGRN.Text, sender.Prim2Text.Text, sender.Prim3Text.Text,
                                                        U, sender.ADR2.Text, sender.WhatsApp.Text, sender.Prim4Text.Text,
                                                        sender.InformText.Text, sender.InformText2.Text, sender.Company.Text,
                                                        sender.FIO1.Text, sender.FIO.Text, sender.FIO2.Text, sender.PassportVidan.Text,
                                                        PassportDate_, sender.PassportCode.Text, sender.PassportSeria.Text, sender.PassportNumber.Text,
                                                        sender.LS.Text, sender.LegalAddress.Text, sender.MailingAddress.Text, sender.BillingAddress.Text,
                                                        sender.ContactPerson.Text, VAT_, sender.UseBaseVAT.Checked)


                PersInfo_.ZIP_CODE = ZIP_CODE_

                PersInfo_.MAX = sender.MAX.Text


                ' With no contract number, or one flagged with Bad_Data_Color, the next free
                ' number is taken. The previously reserved temporary number is released, and the
                ' new numeric one is reserved. PrevContract remembers it so the next save can
                ' release it again.
                If PersInfo_.Contract.Length = 0 Or sender.DOG.ForeColor = Bad_Data_Color Then
                    PersInfo_.Contract = GetFirstFreeContract(True, 0)

                    If sender.PrevContract > -1L Then
                        ' Commands put on CMD_Stack are the command name and its argument joined
                        ' by ChrW(1).
                        SVC_Connector.CMD_Stack.Add("FREE_TEMP_CONTRACT" & ChrW(1) & sender.PrevContract)
                    End If

                    If IsNumeric(PersInfo_.ContractWithoutPreffix) Then
                        SVC_Connector.CMD_Stack.Add("ADD_TEMP_CONTRACT" & ChrW(1) & PersInfo_.ContractWithoutPreffix)

                        sender.PrevContract = PersInfo_.ContractWithoutPreffix
                    End If
                End If

                ' Scan IDs come from the Tag values of the two scan buttons.
                PersInfo_.PassportScanID = sender.Button22.Tag
                PersInfo_.Address2ScanID = sender.Button23.Tag
                ' File attachments are copied from the first selected user's stored personal info,
                ' because the new PersonalInfo2 is built without them.
                If sender.SelectedUsers.Count > 0 Then
                    PersInfo_.UserFiles = sender.SelectedUsers(0).PersonalInfo.UserFiles
                End If
                ' ADR_LBL.Tag holds the address components. The array is grown with ReDim Preserve
                ' when shorter, but never shrunk, so extra trailing components from earlier saves
                ' stay in place.
                If IsNothing(sender.ADR_LBL.Tag) = False Then
                    If PersInfo_.AddressComponents.Length < sender.ADR_LBL.Tag.length Then
                        ReDim Preserve PersInfo_.AddressComponents(sender.ADR_LBL.Tag.length - 1)
                    End If

                    For i2 As Integer = sender.ADR_LBL.Tag.length - 1 To 0 Step -1
                        PersInfo_.AddressComponents(i2) = CLng(sender.ADR_LBL.Tag(i2))
                    Next
                End If


                ' Custom fields, including stock reconciliation, are handled only for a
                ' single-user edit.
                If sender.ManyUsers = False Then

                    '*************************************
                    '*****Сохраняем свойства*************
                    '*****2021.04.21*********************
                    '*************************************

                    Dim LoadStockTM As Boolean = True

                    ' ChangedTM is raised whenever stock rows are rewritten. At the end it
                    ' triggers REFRESH_STOCK and marks the stock as not initialized.
                    Dim ChangedTM As Boolean = False

                    ' Form fields from both collections are reordered to follow U's existing field
                    ' order, with unseen fields added at the end. Example: U has A, B and the form
                    ' has B, C, A, so the slots become [A, B, Nothing], the gap is removed, and C
                    ' is appended.
                    Dim allUserFields2 As List(Of User.PersonalInfo2.FieldsAndValues) = New List(Of User.PersonalInfo2.FieldsAndValues)
                    allUserFields2.AddRange(sender.Fields)
                    allUserFields2.AddRange(sender.Fields2)
                    Dim fav As List(Of User.PersonalInfo2.FieldsAndValues) = New List(Of User.PersonalInfo2.FieldsAndValues)
                    Dim addF As List(Of User.PersonalInfo2.FieldsAndValues) = New List(Of User.PersonalInfo2.FieldsAndValues)
                    For i2 = 0 To allUserFields2.Count - 1
                        fav.Add(Nothing)
                    Next
                    For ijk = 0 To allUserFields2.Count - 1
                        ' FindFieldInUser2 returns the field's position among U's stored fields.
                        ' That position becomes the slot in fav.
                        Dim ind999 As Integer = FindIndexCore.FindFieldInUser2(U, allUserFields2(ijk).GUID)
                        If ind999 > -1 Then
                            fav(ind999) = allUserFields2(ijk)
                        Else
                            addF.Add(allUserFields2(ijk))
                        End If
                    Next
                    For i2 = fav.Count - 1 To 0 Step -1
                        If IsNothing(fav(i2)) = True Then fav.RemoveAt(i2)
                    Next
                    fav.AddRange(addF)

                    allUserFields2 = fav
                    For i = 0 To allUserFields2.Count - 1
                        ' Stock handling works on the result of Clone, and that is what ends up in
                        ' PersInfo_.Fields.
                        Dim fav2 As User.PersonalInfo2.FieldsAndValues = allUserFields2(i).Clone

                        If fav2.FieldType = Core.FieldTypeInfo.Stock Then

                            ' Stock logic runs only for fields listed in sender.ChangedFields.
                            ' Unchanged stock fields are added as they are at AddField.
                            If sender.ChangedFields.IndexOf(fav2.FieldGUID) > -1 Then
                                ' For an item whose stock type has a Master field with
                                ' ParentArray(0) equal to "1", the item's JSON data is read back
                                ' and rewritten. Only numeric keys other than that field's GUID
                                ' are kept. A non-empty value under the removed key sets
                                ' ChangedTM. Errors here are only logged, and the code goes on to
                                ' the link update.
                                Try
                                    If IsArray(fav2.FieldValue) Then
                                        If fav2.FieldValue.length > 1 Then
                                            Dim subItem As Settings.StockItemInfo = FindIndexCore.FindStockItems(fav2.FieldValue(1))
                                            If IsNothing(subItem) = False Then
                                                Dim TSI As Settings.StockTypeInfo = subItem.StockType
                                                If IsNothing(TSI) = False Then

                                                    For Each FI In TSI.Fields
                                                        If FI.FieldType = FieldTypeInfo.Master Then
                                                            If FI.ParentArray(0) = "1" Then

                                                                If CheckDB(sender.SQLobj, sender.NowClosing) Then
                                                                    Dim pda = sender.SQLobj.ReadSQLQuery("SELECT `data` FROM `stock` WHERE `id`=" & CLng(fav2.FieldValue(1)) & ";", False)
                                                                    If pda.Count > 0 Then
                                                                        Dim pda2 As New Dictionary(Of String, String)
                                                                        For Each kvp In ParseJSON(pda(0)(0).ToString)
                                                                            Try
                                                                                If IsNumeric(kvp.Key) Then
                                                                                    If CDbl(kvp.Key) = FI.GUID Then
                                                                                        If kvp.Value.Length > 0 Then ChangedTM = True

                                                                                    Else
                                                                                        pda2.Add(kvp.Key, kvp.Value)
                                                                                    End If
                                                                                End If
                                                                            Catch ex As Exception

                                                                            End Try

                                                                        Next
                                                                        Dim dda0 As String = GetJSON(pda2)
                                                                        ' Backslashes, double quotes and apostrophes are
                                                                        ' escaped before the JSON is embedded in the quoted
                                                                        ' SQL literal.
                                                                        AddToSQLStack(String.Format("UPDATE `stock` SET `data` = '{0}' WHERE `id`={1};", dda0.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'"), subItem.GUID), False)

                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)
                                End Try

                                ' FieldValue(1) is used as the stock item id and FieldValue(2) as
                                ' the linked count. Its length selects the branch: countable items
                                ' act below only when it has fewer than 4 elements.
                                If IsArray(fav2.FieldValue) Then


                                    Dim subItem As Settings.StockItemInfo = FindIndexCore.FindStockItems(CLng(fav2.FieldValue(1)))

                                    If IsNothing(subItem) = False Then

                                        ' A countable item is linked whole to one user. It gets
                                        ' balance 0 and a single link with count 1, and the item
                                        ' previously stored in this field is released.
                                        If subItem.StockType.Countable = True Then
                                            If fav2.FieldValue.Length < 4 Then

                                                ' An item without links gets a placeholder link
                                                ' first, so LinkedTo(0) exists when it is
                                                ' overwritten below.
                                                If subItem.LinkedTo.Count = 0 Then
                                                    subItem.LinkedTo.Add(New Settings.StockItemInfo.LinkedInfo(Settings.StockItemInfo.LinketToTypeInfo.Unknown, 0, fav2.FieldGUID, Decimal.One))
                                                End If

                                                ' U.PersonalInfo is replaced only after this loop,
                                                ' so FindFieldInUser still returns the field's
                                                ' previous value, meaning the item held before this
                                                ' edit.
                                                Dim fav1 As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInUser(U, fav2.FieldGUID)
                                                If IsNothing(fav1) = False Then
                                                    If fav1.FieldValue.Length > 1 Then

                                                        Try
                                                            Dim subItem2 = FindIndexCore.FindStockItems(CLng(fav1.FieldValue(1)))
                                                            Dim newLink As New StringBuilder
                                                            Dim newBallance As Single = 0

                                                            If IsNothing(subItem2) = False Then
                                                                newBallance = subItem2.BaseBalance
                                                                ' In-memory links of the previous item that point at
                                                                ' this field are removed. The previous item's
                                                                ' database row is then reset to balance 1 with no
                                                                ' links.
                                                                For i3 = subItem2.LinkedTo.Count - 1 To 0 Step -1
                                                                    If subItem2.LinkedTo(i3).LinkedField = fav1.FieldGUID Then
                                                                        subItem2.LinkedTo.RemoveAt(i3)

                                                                    Else
                                                                        newLink.Append(0 & "|" & subItem2.LinkedTo(i3).LinkedTo & "|" & fav1.FieldGUID & "|" & subItem2.LinkedTo(i3).Count & "/")
                                                                        newBallance -= subItem2.LinkedTo(i3).Count

                                                                    End If
                                                                Next

                                                            End If
                                                            'Clear link

                                                            AddToSQLStack("UPDATE `stock` SET `balance`=1, `linked_to`='' WHERE `id` = " & CLng(fav1.FieldValue(1)) & ";", True)
                                                            ' Each link clearing is logged with the current
                                                            ' stack trace.
                                                            WriteToLog("[dbg] Clear stock item link! " & System.Environment.StackTrace)
                                                        Catch ex As Exception
                                                            ErrorToLog(ex, "", False, False)
                                                        End Try
                                                    End If
                                                End If


                                                ' The in-memory item is updated so it matches the
                                                ' row written on the next SQL line: balance 0,
                                                ' linked to this user's ShortGUID through this
                                                ' field.
                                                subItem.Balance = 0
                                                If subItem.LinkedTo.Count = 0 Then
                                                    subItem.LinkedTo.Add(New Settings.StockItemInfo.LinkedInfo(Settings.StockItemInfo.LinketToTypeInfo.User, 0, 0, Decimal.Zero))
                                                End If
                                                subItem.LinkedTo(0).LinkedToType = Settings.StockItemInfo.LinketToTypeInfo.User
                                                subItem.LinkedTo(0).LinkedTo = U.Autorize.ShortGUID
                                                subItem.LinkedTo(0).Count = Decimal.One

                                                AddToSQLStack("UPDATE `stock` SET `balance`=0, `linked_to`='0|" & U.Autorize.ShortGUID & "|" & fav2.FieldGUID & "' WHERE `id` = " & subItem.GUID & ";", True)


                                            Else
                                                If fav2.FieldValue.Length < 2 Then
                                                    subItem.LinkedTo.Clear()
                                                    subItem.Balance = Decimal.One
                                                    AddToSQLStack("UPDATE `stock` SET `balance`=1, `linked_to`='' WHERE `id` = " & subItem.GUID & ";", True)
                                                    WriteToLog("[dbg] Clear stock item link! " & System.Environment.StackTrace)
                                                End If

                                            End If
                                            ' Any change to a countable stock field sets
                                            ' ChangedTM, whichever branch ran.
                                            ChangedTM = True
                                        Else


                                            ' A non-countable item needs the database. If CheckDB
                                            ' fails, the jump to AddField keeps the field but
                                            ' skips every stock update for it.
                                            If LoadStockTM Then
                                                LoadStockTM = True
                                                If CheckDB(sender.SQLobj, sender.NowClosing) = False Then GoTo AddField

                                            End If

                                            'Изменяем прлю

                                            Dim fav1 As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInUser(U, fav2.FieldGUID)
                                            ' The previous item's links are rebuilt from its
                                            ' linked_to column, which holds
                                            ' "type|target|field|count/" records. A record whose
                                            ' field is still on the form is kept when that field
                                            ' still points at the same item, or when it belongs to
                                            ' another user. Records for fields missing from the
                                            ' form are dropped.
                                            If IsNothing(fav1) = False Then
                                                If fav1.FieldValue.Length > 1 Then
                                                    Dim subItem2 = FindIndexCore.FindStockItems(CLng(fav1.FieldValue(1)))

                                                    If IsNothing(subItem2) = False Then
                                                        Dim oldBallance As Decimal
                                                        Dim newBallance As Decimal
                                                        Dim arST = sender.SQLobj.ReadSQLQuery("SELECT `base_balance`, `linked_to` FROM `stock` WHERE `id`=" & CLng(fav1.FieldValue(1)) & ";", False)
                                                        If arST.Count > 0 Then
                                                            oldBallance = arST(0)(0)

                                                            ' The text is split on "/" into records. The empty
                                                            ' piece after the final "/" has fewer than four
                                                            ' parts and is skipped by the length check.
                                                            Dim st2 As String() = arST(0)(1).ToString.Split("/")
                                                            newBallance = oldBallance
                                                            Dim newLink As New StringBuilder

                                                            Dim isChanged As Boolean = False

                                                            Dim delta_bal As Decimal = 0

                                                            subItem2.LinkedTo.Clear()
                                                            For Each s1 As String In st2
                                                                Dim p2 As String() = s1.Split("|")
                                                                If p2.Length > 3 Then
                                                                    Dim e1 As Integer = p2(0)
                                                                    Dim e2 As Long = p2(1)
                                                                    Dim E3 As Long = p2(2)
                                                                    ' The count is normalized to the local decimal
                                                                    ' separator before the implicit conversion to
                                                                    ' Decimal.
                                                                    Dim e4 As Decimal = p2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                                                                    For i3 = allUserFields2.Count - 1 To 0 Step -1
                                                                        If allUserFields2(i3).FieldGUID = E3 Then
                                                                            If allUserFields2(i3).FieldValue(1) = fav1.FieldValue(1) Then

                                                                                Dim LnnInfo3 As New Settings.StockItemInfo.LinkedInfo(e1, e2, E3, e4)


                                                                                subItem2.LinkedTo.Add(LnnInfo3)
                                                                                newLink.Append(e1 & "|" & e2 & "|" & E3 & "|" & e4 & "/")
                                                                                newBallance -= e4

                                                                            Else
                                                                                If e2 <> U.Autorize.ShortGUID Then

                                                                                    Dim LnnInfo3 As New Settings.StockItemInfo.LinkedInfo(e1, e2, E3, e4)


                                                                                    subItem2.LinkedTo.Add(LnnInfo3)
                                                                                    newLink.Append(e1 & "|" & e2 & "|" & E3 & "|" & e4 & "/")
                                                                                    newBallance -= e4

                                                                                End If

                                                                            End If

                                                                            ' Only the first form field with a matching GUID is
                                                                            ' considered for each record.
                                                                            Exit For
                                                                        End If
                                                                    Next

                                                                End If


                                                            Next

                                                            ' The balance is base_balance minus every kept count
                                                            ' minus Reserved(). Example: base 10, kept counts 2
                                                            ' and 3, Reserved 1 give a balance of 4.
                                                            newBallance -= subItem2.Reserved()
                                                            subItem2.Balance = newBallance
                                                            ' The balance is written with "." as decimal point,
                                                            ' whatever the current culture, and the rebuilt link
                                                            ' text is escaped.
                                                            AddToSQLStack("UPDATE `stock` SET `balance` = " & newBallance.ToString.Replace(",", ".") & ", `linked_to`='" & EscapeString(newLink.ToString) & "' WHERE `id` = " & subItem2.GUID & ";", True)

                                                        End If

                                                        ChangedTM = True


                                                    End If
                                                End If
                                            End If

                                            'Добавляем прилу
                                            If IsNothing(sender.SQLobj) = False Then

                                                ' The newly selected item is reread from the
                                                ' database. The record for this user and field (type
                                                ' 0) gets the new count from FieldValue(2). Other
                                                ' records keep their counts, and every count is
                                                ' subtracted from base_balance.
                                                Dim subItem2 = sender.SQLobj.ReadSQLQuery("SELECT `base_balance`,  `linked_to` FROM `stock` WHERE `id`=" & subItem.GUID & ";", False)


                                                If subItem2.Count > 0 Then
                                                    Dim oldBallance As Decimal = subItem2(0)(0)

                                                    Dim st2 As String() = subItem2(0)(1).ToString.Split("/")
                                                    Dim newBallance As Decimal = oldBallance
                                                    Dim newLink As New StringBuilder

                                                    Dim isChanged As Boolean = False

                                                    subItem.LinkedTo.Clear()
                                                    For Each s1 As String In st2
                                                        Dim p2 As String() = s1.Split("|")
                                                        If p2.Length > 3 Then
                                                            Dim e1 As Integer = p2(0)
                                                            Dim e2 As Long = p2(1)
                                                            Dim E3 As Long = p2(2)
                                                            Dim e4 As Decimal = p2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                                                            Dim LnnInfo3 As New Settings.StockItemInfo.LinkedInfo(e1, e2, E3, e4)


                                                            subItem.LinkedTo.Add(LnnInfo3)

                                                            If e1 = 0 Then
                                                                If e2 = U.Autorize.ShortGUID And E3 = fav2.FieldGUID Then
                                                                    isChanged = True
                                                                    newLink.Append("0|" & U.Autorize.ShortGUID & "|" & fav2.FieldGUID & "|" & fav2.FieldValue(2) & "/")
                                                                    newBallance -= fav2.FieldValue(2)
                                                                    Continue For
                                                                End If
                                                            End If


                                                            newLink.Append(e1 & "|" & e2 & "|" & E3 & "|" & e4 & "/")
                                                            newBallance -= e4
                                                        End If


                                                    Next
                                                    ' When no record for this user existed and
                                                    ' FieldValue has fewer than 4 elements, a new record
                                                    ' is appended. In that case subItem.Balance is only
                                                    ' reduced by the new count, while the SQL row gets
                                                    ' the fully recomputed balance.
                                                    If isChanged = False Then
                                                        If fav2.FieldValue.Length < 4 Then
                                                            newLink.Append("0|" & U.Autorize.ShortGUID & "|" & fav2.FieldGUID & "|" & fav2.FieldValue(2) & "/")
                                                            newBallance -= fav2.FieldValue(2)
                                                            newBallance -= subItem.Reserved()
                                                            subItem.Balance -= fav2.FieldValue(2)

                                                        End If

                                                    Else
                                                        ' When an existing record was updated, the in-memory
                                                        ' balance is set to the recomputed value minus
                                                        ' Reserved(). Example: base 10, other records 2, new
                                                        ' count 3, Reserved 0 give 5.
                                                        newBallance -= subItem.Reserved()
                                                        subItem.Balance = newBallance

                                                    End If

                                                    AddToSQLStack("UPDATE `stock` SET `balance` = " & newBallance.ToString.Replace(",", ".") & ", `linked_to`='" & EscapeString(newLink.ToString) & "' WHERE `id` = " & subItem.GUID & ";", True)
                                                    ChangedTM = True

                                                End If
                                            End If


                                        End If

                                    End If

                                End If
                            End If

                        End If

' Jump target for a failed database check. Every field, stock or not, reaches this point and is
' added to the new personal info.
AddField:
                        PersInfo_.Fields.Add(fav2)

                    Next

                    ' For each deleted field GUID, a stock field is released from its item.
                    ' Countable items go back to balance 1 with no links. Non-countable items keep
                    ' every link except this user's link through this field, and their balance is
                    ' also set to 1.
                    For Each dlt In sender.DeletedStockFields
                        For i2 = 0 To allUserFields2.Count - 1
                            Dim fav2 As User.PersonalInfo2.FieldsAndValues = allUserFields2(i2)
                            If fav2.FieldGUID = dlt Then
                                If fav2.FieldType = Core.FieldTypeInfo.Stock Then
                                    If IsArray(fav2.FieldValue) Then

                                        Dim subItem As Settings.StockItemInfo = FindIndexCore.FindStockItems(CLng(fav2.FieldValue(1)))

                                        If IsNothing(subItem) = False Then
                                            If subItem.StockType.Countable = True Then
                                                AddToSQLStack("UPDATE `stock` SET `balance` = 1, `linked_to`='' WHERE `id` = " & subItem.GUID & ";", False)
                                            Else
                                                Dim newLink As New StringBuilder

                                                Try

                                                    For Each subItem2 As Settings.StockItemInfo.LinkedInfo In subItem.LinkedTo

                                                        If subItem2.LinkedField <> fav2.FieldGUID Or subItem2.LinkedTo <> U.Autorize.ShortGUID Then
                                                            newLink.Append(CInt(subItem2.LinkedToType) & "|" & subItem2.LinkedTo & "|" & subItem2.LinkedField & "|" & subItem2.Count & "/")
                                                        End If
                                                    Next


                                                Catch ex As Exception
                                                    ErrorToLog(ex, "", False, False)
                                                End Try
                                                AddToSQLStack("UPDATE `stock` SET `balance` = 1, `linked_to`='" & EscapeString(newLink.ToString) & "' WHERE `id` = " & subItem.GUID & ";", False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' REMOVE_USER_FIELDS is queued for every deleted GUID, whether or not it
                        ' matched a stock field.
                        SVC_Connector.CMD_Stack.Add("REMOVE_USER_FIELDS" & ChrW(1) & U.Autorize.ShortGUID & ChrW(1) & dlt)
                    Next
                    ' The stock refresh command and the StockInitialized reset happen once, after
                    ' all fields are processed.
                    If ChangedTM Then

                        SVC_Connector.CMD_Stack.Add("REFRESH_STOCK")
                        MyParams.StockInitialized = False
                    End If

                    '*****************************************
                    '****************************************

                End If

                ' ShortAddress is carried over from the old personal info before U.PersonalInfo is
                ' replaced.
                PersInfo_.ShortAddress = U.PersonalInfo.ShortAddress
                U.PersonalInfo = PersInfo_
            End If


            ' The address is recomputed from components for every save, including bulk edits that
            ' left PersonalInfo untouched.
            GetAddressFromComponents(U, False, False, MyParams.ShortAddressSize, False, False)

            ' UsePersonalSpeed follows the form only when the bulk limits panel is not locked. For
            ' a single user the Tag is expected to be False.
            If sender.ManyUsersLimsPanel.Tag = False Then U.Billing.UsePersonalSpeed = sender.PersSpeedEnabed

            For i = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                Dim tmpSSB() As String = Split(U.Autorize.IP_MAC(i)._IP, ".")
                If tmpSSB.Length = 4 Then
                    U.Autorize.IP_MAC(i)._IP = Int(tmpSSB(0)) & "." & Int(tmpSSB(1)) & "." & Int(tmpSSB(2)) & "." & tmpSSB(3)
                End If
            Next

            ' With sender.Tag "0", the login and creating cashier are upserted into last_users
            ' with the current Unix time. The shortguid column is written as 0.
            If sender.Tag = "0" Then
                Dim StatmentLog As String = EscapeString(U.Autorize.Login)
                Dim DateTime_ As String = DateToUNIXtime(Now)
                AddToSQLStack("INSERT INTO `last_users` (`user_login`, `shortguid`, `creator_id`, `actiontime`) VALUES (" &
                              "'" & StatmentLog & "',0,'" & MyCashier.GUID & "'," & DateTime_ & ") ON DUPLICATE KEY " &
                              "UPDATE `user_login` = '" & StatmentLog & "', " &
                              "`shortguid` = 0, " &
                              "`creator_id` = '" & MyCashier.GUID & "', " &
                              "`actiontime` = " & DateTime_ & ";",
                              False)

            End If
        Catch ex As Exception

            ' Any failure is logged and the action is broken off through BreakAction.
            ErrorToLog(ex, "", False, False)
            ' BreakAction tells the caller the save did not finish. U may already be partly
            ' updated at this point.
            sender.BreakAction = True
        End Try
        ' The same U instance passed in is returned in every case.
        Return U
    End Function

End Module
