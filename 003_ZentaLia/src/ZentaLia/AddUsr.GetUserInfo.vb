' Builds the final state of a user record from this form's controls and returns it. GetUserInfo
' takes the user object U and its index IND in UsersArray (-1 for a user not yet in the array),
' then replaces or overwrites U's authorization, tariff, group, speeds, hourly time billing, month
' and day limits and personal data. A control whose foreground is DarkGray counts as untouched, so
' the value stored in UsersArray(IND) is kept instead of the control's text. Me.Tag tells a new
' user (0) from an edit (1). Authorization is replaced before the tariff is set, so a cancelled
' tariff confirmation returns U with BreakAction set and its authorization already replaced.
#Region "Imports"

Imports System
Imports System.Math
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Xml.Serialization
Imports System.Threading.Timer
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

#End Region

Namespace ZentaLia
Partial Class AddUsr
    Inherits Form

    Private Function GetUserInfo(ByVal U As User, ByVal IND As Integer) As User

        ' Any failing statement is skipped and execution goes on with the next one, so a bad
        ' conversion or a missing entry leaves that single field unchanged instead of stopping the
        ' method.
        On Error Resume Next

        '--------------------creating autorization settings------------------------

        Dim FeeDateC As Date, MonthTrafC As Decimal, CurMonthDateStartC As Date, CurDayTrafC As Decimal, CurDayDateStartC As Date, DelayedPayC As Date
        Dim dat1, dat2, AutorizePrio As String
        ' The date range comes from the two text boxes only when they are active for this mode;
        ' otherwise the user's stored Date1 and Date2 are kept.
        If ManyUsers Then
            If ManyUsersDatesPanel.Tag = False Then
                dat1 = DataText1.Text
                dat2 = DataText2.Text
            Else
                dat1 = U.Autorize.Date1
                dat2 = U.Autorize.Date2
            End If
        Else
            If DatesPanel.Enabled Then
                dat1 = DataText1.Text
                dat2 = DataText2.Text
            Else
                dat1 = U.Autorize.Date1
                dat2 = U.Autorize.Date2
            End If
        End If

        ' A DarkGray priority box means the priority was not touched, so the stored user's
        ' priority is used.
        AutorizePrio = If(PriorityBOX.ForeColor = Color.DarkGray, UsersArray(IND).Billing.Priority, PriorityBOX.Text)

        ' Text that is present but not a valid date falls back to the stored date, even when the
        ' date panel was active.
        If DataText1.Text.Length > 0 And Not IsDate(DataText1.Text) Then dat1 = U.Autorize.Date1
        If DataText2.Text.Length > 0 And Not IsDate(DataText2.Text) Then dat2 = U.Autorize.Date2

        Dim DialIn As String, DialInEN As Boolean

        DialIn = U.Autorize.DialInName

        ' A dial-in name typed or picked by the operator is lowercased before it is looked up in
        ' PPP_Auth.
        If DialIn_.ForeColor <> Color.DarkGray Then DialIn = DialIn_.Text.ToLower

        DialInEN = If(OnOff.ForeColor = Color.DarkGray, U.Autorize.Enabled, OnOff.Checked)

        ' With sync towards TI enabled in this direction, a TI user always gets dial-in enabled,
        ' whatever the OnOff box says.
        If MyParams.BillParams.TISyncDirection = False And MyParams.BillParams.SyncToTI = True Then
            If U.Billing.TIUser Then DialInEN = True
        End If

        ' With the user frame enabled, name, login, password and every IP/MAC row are taken from
        ' the form; otherwise they are kept from the user.
        If UserFrame.Enabled Then

            ' A MAC field flagged with Bad_Data_Color is cleared before it is copied into the rows
            ' below.
            If MacText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then MacText.Text = ""

            ' These lists run in parallel by index: index 0 is the main row from IpText and
            ' MacText, and index 1 onward comes from the Addintional* and Acc_Indixes collections
            ' in the same order.
            Dim IPs As New List(Of String), Comments As New List(Of String), MACs As New List(Of String), Logins As New List(Of String), Passs As New List(Of String)
            Dim CreationDates As New List(Of Date), AccIndexes As New List(Of Integer), GUIDs As New List(Of Long)

            IPs.Add(IpText.Text)
            IPs.AddRange(AddintionalIP)
            MACs.Add(MacText.Text)
            MACs.AddRange(AddintionalMAC)
            Comments.Add(IP_Comment)
            Comments.AddRange(AddintionalComments)
            CreationDates.Add(Date.MinValue)
            CreationDates.AddRange(AddintionalCreationDate)
            Logins.Add("")
            Passs.Add("")
            AccIndexes.Add(0)
            AccIndexes.AddRange(Acc_Indixes)
            Logins.AddRange(AddintionalLogins)
            Passs.AddRange(AddintionalPasss)
            ' The main row reuses the GUID of the stored user's first IP/MAC entry, so it is
            ' matched and updated in place instead of being added again.
            GUIDs.Add(If(IND > -1, UsersArray(IND).Autorize.IP_MAC(0).GUID, 0L))
            GUIDs.AddRange(AdditionalGUIDs)

            Dim IpMacList As List(Of Settings.IP_MAC_Info)

            If IND > -1 Then

                ' IpMacList is the same List object as the stored user's IP_MAC, so the removals
                ' and edits below change UsersArray(IND) directly.
                IpMacList = UsersArray(IND).Autorize.IP_MAC

                ' Walks backwards so RemoveAt does not shift entries that are still to be checked.
                ' For example, with stored GUIDs 5, 7, 9 and form GUIDs 5, 9, only the entry with
                ' GUID 7 is removed.
                For i As Integer = IpMacList.Count - 1 To 0 Step -1
                    Dim Found As Boolean = False
                    For x As Integer = 0 To GUIDs.Count - 1
                        If GUIDs(x) = IpMacList(i).GUID Then
                            Found = True
                            Exit For
                        End If
                    Next
                    If Not Found Then IpMacList.RemoveAt(i)
                Next

                For x As Integer = 0 To IPs.Count - 1
                    Dim Info As Settings.IP_MAC_Info = FindIPIndexFromGUID(UsersArray(IND), GUIDs(x))
                    If Not IsNothing(Info) Then
                        ' Info came from the same list, so its index in
                        ' UsersArray(IND).Autorize.IP_MAC is also its index in IpMacList.
                        Dim InfoInd As Integer = UsersArray(IND).Autorize.IP_MAC.IndexOf(Info)
                        IpMacList(InfoInd).Acc_index = AccIndexes(x)
                        ' The Logins and Passs lists can be shorter than IPs, so credentials are
                        ' copied only for rows that have them.
                        If Logins.Count > x Then
                            IpMacList(InfoInd).AdditionalCrendential.Login = Logins(x)
                            IpMacList(InfoInd).AdditionalCrendential.Pass = Passs(x)
                        End If
                        IpMacList(InfoInd).CreationDate = CreationDates(x)
                        IpMacList(InfoInd).IP = IPs(x)
                        IpMacList(InfoInd).MAC = MACs(x)
                        IpMacList(InfoInd).Comment = Comments(x)
                    Else
                        ' Rows with no stored match become new entries; the integer form of the IP
                        ' is computed here from the address text.
                        Dim NewInfo As New Settings.IP_MAC_Info(IPs(x), MACs(x), ConvertIPtoINT(IPs(x)), Comments(x), 0L, U)
                        NewInfo.Acc_index = AccIndexes(x)
                        If Logins.Count > x Then
                            NewInfo.AdditionalCrendential.Login = Logins(x)
                            NewInfo.AdditionalCrendential.Pass = Passs(x)
                        End If
                        NewInfo.CreationDate = CreationDates(x)
                        IpMacList.Add(NewInfo)
                    End If
                Next

            Else

                ' A user not yet in UsersArray gets a fresh list built from every form row.
                IpMacList = New List(Of Settings.IP_MAC_Info)

                For x As Integer = 0 To IPs.Count - 1
                    Dim NewInfo As New Settings.IP_MAC_Info(IPs(x), MACs(x), ConvertIPtoINT(IPs(x)), Comments(x), 0L, U)
                    NewInfo.Acc_index = AccIndexes(x)
                    If Logins.Count > x Then
                        NewInfo.AdditionalCrendential.Login = Logins(x)
                        NewInfo.AdditionalCrendential.Pass = Passs(x)
                    End If
                    NewInfo.AdditionalCrendential.Login = Logins(x)
                    NewInfo.AdditionalCrendential.Pass = Passs(x)
                    NewInfo.CreationDate = CreationDates(x)
                    IpMacList.Add(NewInfo)
                Next

            End If

            ' The dial-in name starts from a Strings table entry and is replaced by the matching
            ' PPP_Auth entry, or by "any" when the third choice of DialIn_ is selected.
            Dim DialInName As String = Strings(372)
            Dim DialInInd As Integer = PPP_Auth.IndexOf(DialIn)

            If DialInInd > -1 Then
                DialInName = PPP_Auth(DialInInd)
            ElseIf DialIn_.SelectedIndex = 2 Then
                DialInName = "any"
            End If

            ' The old authorization object is replaced as a whole; its ShortGUID and ShortGUID2
            ' are carried over from the stored user when there is one.
            Dim NewAutorize As New User.AutorizeSettings(NameText.Text.Trim(" "c), LoginText.Text.Trim(" "c), PassText.Text, IpMacList, If(MacText.Enabled, MacText.Text, ""), dat1, dat2, DialInEN, DialInName, If(IND > -1, UsersArray(IND).Autorize.ShortGUID, U.Autorize.ShortGUID), U)

            NewAutorize.ShortGUID2 = If(IND > -1, UsersArray(IND).Autorize.ShortGUID2, 0)
            If DialIn_.SelectedIndex = 1 Then NewAutorize.HotSpot = True
            NewAutorize.PrevIP = U.Autorize.PrevIP
            ' Changing the dial-in name clears the caller ID held in the active state.
            If U.Autorize.DialInName <> DialInName Then U.ActiveState.CallerID = ""
            NewAutorize.InterfaseName = Interfaces.Text
            ' A new end date re-enables sending to this user by turning off NoSendSMMore.
            If U.Autorize.Date2 <> NewAutorize.Date2 Then U.Billing.NoSendSMMore = False

            U.Autorize = NewAutorize

        Else

            Dim IPs As New List(Of String), MACs As New List(Of String), Comments As New List(Of String), Logins As New List(Of String), Passs As New List(Of String)
            Dim IpMacList As List(Of Settings.IP_MAC_Info)

            If IND > -1 Then

                ' With the frame disabled, an existing user keeps its IP/MAC list untouched; only
                ' a user not yet in the array gets one row from IpText and MacText.
                IpMacList = UsersArray(IND).Autorize.IP_MAC

            Else

                IpMacList = New List(Of Settings.IP_MAC_Info)

                IPs.Add(IpText.Text)
                MACs.Add(MacText.Text)
                Comments.Add(IP_Comment)
                Logins.Add("")
                Passs.Add("")

                For x As Integer = 0 To IPs.Count - 1
                    Dim NewInfo As New Settings.IP_MAC_Info(IPs(x), MACs(x), ConvertIPtoINT(IPs(x)), Comments(x), 0L, U)
                    NewInfo.AdditionalCrendential.Login = Logins(x)
                    NewInfo.AdditionalCrendential.Pass = Passs(x)
                    IpMacList.Add(NewInfo)
                Next

            End If

            Dim DialInName As String = Strings(372)
            Dim DialInInd As Integer = PPP_Auth.IndexOf(DialIn)

            If DialInInd > -1 Then
                DialInName = PPP_Auth(DialInInd)
            ElseIf DialIn_.SelectedIndex = 2 Then
                DialInName = "any"
            End If

            ' Name, login and password are kept from the user, and the MAC comes from the first
            ' IP/MAC entry.
            Dim NewAutorize As New User.AutorizeSettings(U.Autorize.Client.Trim(" "c), U.Autorize.Login.Trim(" "c), U.Autorize.Pass, IpMacList, IpMacList(0).MAC, dat1, dat2, DialInEN, DialInName, If(IND > -1, UsersArray(IND).Autorize.ShortGUID, U.Autorize.ShortGUID), U)

            NewAutorize.ShortGUID2 = If(IND > -1, UsersArray(IND).Autorize.ShortGUID2, 0)
            If DialIn_.SelectedIndex = 1 Then NewAutorize.HotSpot = True
            NewAutorize.InterfaseName = If(Interfaces.ForeColor = Color.DarkGray, UsersArray(IND).Autorize.InterfaseName, Interfaces.Text)
            ' In this branch a TI user always has DialIn turned off on the new settings.
            If U.Billing.TIUser Then NewAutorize.DialIn = False
            NewAutorize.PrevIP = U.Autorize.PrevIP
            If U.Autorize.DialInName <> DialInName Then U.ActiveState.CallerID = ""
            If U.Autorize.Date2 <> NewAutorize.Date2 Then U.Billing.NoSendSMMore = False

            If IND > -1 Then
                ' An untouched (DarkGray) dial-in control restores the stored dial-in name, DialIn
                ' flag and HotSpot flag, overriding the values set just above.
                If DialIn_.ForeColor = Color.DarkGray Then
                    NewAutorize.DialInName = UsersArray(IND).Autorize.DialInName
                    NewAutorize.DialIn = UsersArray(IND).Autorize.DialIn
                    NewAutorize.HotSpot = UsersArray(IND).Autorize.HotSpot
                End If
            End If

            U.Autorize = NewAutorize

        End If

        ' Every user passing through this method ends up with IgnoreARP_IP set.
        U.Autorize.IgnoreARP_IP = True

        MonthTrafC = 0
        FeeDateC = Date.MinValue
        CurDayTrafC = 0
        DelayedPayC = Date.MinValue

        ' For an existing user the counters are captured, and an unset month start, fee date or
        ' day start is set to Today in UsersArray(IND) itself. For a new user the start dates stay
        ' at Date.MinValue.
        If IND > -1 Then
            MonthTrafC = UsersArray(IND).MonthTrafLimits.CurMonthTraffic
            If UsersArray(IND).MonthTrafLimits.CurMonthStart = Date.MinValue Then UsersArray(IND).MonthTrafLimits.CurMonthStart = Today
            If UsersArray(IND).Billing.FeeDate = Date.MinValue Then UsersArray(IND).Billing.FeeDate = Today
            CurMonthDateStartC = UsersArray(IND).MonthTrafLimits.CurMonthStart
            FeeDateC = UsersArray(IND).Billing.FeeDate
            DelayedPayC = UsersArray(IND).Billing.DelayedPayStartIn
            CurDayTrafC = UsersArray(IND).DayTrafLimits.CurDayTraffic
            If UsersArray(IND).DayTrafLimits.CurDayStart = Date.MinValue Then UsersArray(IND).DayTrafLimits.CurDayStart = Today
            CurDayDateStartC = UsersArray(IND).DayTrafLimits.CurDayStart
        End If

        ' SetRx and SetTx are saved here and written back after SetTarif and SetGroup, so those
        ' calls cannot leave them changed.
        Dim _SetRX As Long = U.Billing.SetRx, _SetTX As Long = U.Billing.SetTx

        ' Speed and burst fields flagged with Bad_Data_Color are reset to "0" before they are read
        ' below.
        If RxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then RxText.Text = "0"
        If TxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then TxText.Text = "0"
        If BurstProz.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then BurstProz.Text = "0"
        If BurstTime.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then BurstTime.Text = "0"

        Dim num As Single = Convert.ToSingle(U.Billing.SpentMoney)
        Dim TarName As String = ""
        Dim INF As Settings.TarifInfo = Nothing

        If IND > -1 Then
            TarName = If(TarifsBOX.ForeColor = Color.DarkGray, UsersArray(IND).Billing.Tarif.Name, TarifsBOX.Text)
        Else
            TarName = TarifsBOX.Text
        End If

        ' INF can be Nothing when the tariff is not found; each use below checks for that first.
        INF = FindTarifIndex(TarName, True, Nothing)

        ' Only in edit mode, and only when the tariff name differs from the user's current one.
        If (U.Billing.Tarif.Name <> TarName) And Me.Tag = 1 Then 'режим изменения. тариф сменился

            If Not IsNothing(INF) Then

                ' Moving into or out of an archived tariff needs confirmation. Cancelling sets
                ' BreakAction and returns U at once, with its authorization already replaced above
                ' but the tariff unchanged.
                If INF.Archive And U.Billing.Tarif.Archive = False Then
                    If MsgBox(Strings(1045), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then BreakAction = True : Return U
                ElseIf INF.Archive = False And U.Billing.Tarif.Archive Then
                    If MsgBox(Strings(1046), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then BreakAction = True : Return U
                    U.ActiveState.LastActiveTime2 = Now 'сразу же обновим время последней активности...
                End If

                ' The tariff itself decides whether all of the user's traffic is cleared when it
                ' is assigned.
                If INF.ResetTrafficAfterSetTarif = True Then
                    ResetUserTraffic(U, ResetTrafficInfo.AllTraffic)
                End If
            End If
            'вот,нафик, мучаюс с этим...
            U.Billing.NextTarif = 0
            ' Any scheduled tariff change is dropped, and the activation time of the new tariff is
            ' set to now.
            U.Billing.CurrTarifActivated = Now
            U.Billing.NextTarifChangeDate = DateTime.MinValue

        End If

        If Me.Tag = 0 Then
            ' Only a new user gets the tariff's initial balance processed.
            If Not IsNothing(INF) Then ProcessInitialBallance(U, INF)
        End If

        U.Billing.AdminsTarifChanged = True

        ' NoPayWithSetTarif is on only for the duration of this SetTarif call and is turned off
        ' again right after it.
        U.Billing.NoPayWithSetTarif = True
        U.Billing.ChangeTariffInitiator = 2
        U.Billing.SetTarif(TarName, False, False, True, False, False, False)
        U.Billing.NoPayWithSetTarif = False

        Dim Goup_ As String = ""

        If IND > -1 Then
            Goup_ = If(GroupsBOX.ForeColor = Color.DarkGray, UsersArray(IND).Billing.Group.Name, GroupsBOX.Text)
            ' For an existing user the MT status and the Prev* speed, priority and burst values
            ' are copied from the stored record, since U is about to get new speeds below.
            U.Billing.MTstatusON = UsersArray(IND).Billing.MTstatusON
            U.Billing.PrevSetRx = UsersArray(IND).Billing.PrevSetRx
            U.Billing.PrevSetTx = UsersArray(IND).Billing.PrevSetTx
            U.Billing.PrevPriority = UsersArray(IND).Billing.PrevPriority
            U.Billing.PrevBurstProz = UsersArray(IND).Billing.PrevBurstProz
            U.Billing.PrevBurstTime = UsersArray(IND).Billing.PrevBurstTime
        Else
            Goup_ = GroupsBOX.Text
        End If

        U.Billing.SetGroup(Goup_, False)

        AddSMSServiceForClient(U)

        Dim RX_, TX_ As String

        ' In ManyUsers mode, when ManyUsersLimsPanel.Tag is set, the top speeds are kept from the
        ' stored user instead of being read from the text boxes.
        If ManyUsers Then

            If ManyUsersLimsPanel.Tag Then

                RX_ = UsersArray(IND).Billing.TopRx
                TX_ = UsersArray(IND).Billing.TopTx

            Else

                RX_ = RxText.Text
                TX_ = TxText.Text

            End If

        Else

            RX_ = RxText.Text
            TX_ = TxText.Text

        End If

        U.Billing.TopRx = RX_ : U.Billing.TopTx = TX_
        U.Billing.Priority = AutorizePrio
        U.Billing.UseTimeBilling = TimeCheck.Checked
        U.Billing.BurstProz = BurstProz.Text
        ' The burst time text is compared as a number and capped at 59, so "75" is stored as 59
        ' and "30" stays "30".
        U.Billing.BurstTime = If(BurstTime.Text <= 59, BurstTime.Text, 59)
        U.Billing.SetRx = _SetRX
        U.Billing.SetTx = _SetTX

        'вот, если юзер новый, то выключаем отправку СМС для него
        If Me.Tag = 0 Then U.Billing.NoSendSMMore = True

        '--------------------------------------------creating traffic and priority settings----------------------------------------------------------
        If ManyUsers Then

            If ManyUsersTimeLimsPanel.Tag = False Then

                ' All 24 hourly slots (indexes 0 to 23) are first filled with the top speeds, then
                ' GetTimeBilling builds the time billing from TimeList on top of them and replaces
                ' the whole object.
                ReDim U.Billing.TimeBilling.TopTx24h(23)
                ReDim U.Billing.TimeBilling.TopRx24h(23)

                For i As Integer = 0 To 23
                    U.Billing.TimeBilling.TopTx24h(i) = U.Billing.TopTx
                    U.Billing.TimeBilling.TopRx24h(i) = U.Billing.TopRx
                Next

                U.Billing.TimeBilling = GetTimeBilling(TimeList, False, U.Billing.TimeBilling.TopRx24h, U.Billing.TimeBilling.TopTx24h)

            Else

                ' When ManyUsersTimeLimsPanel.Tag is set, the stored user's time billing object is
                ' reused as is.
                U.Billing.TimeBilling = UsersArray(IND).Billing.TimeBilling

            End If

        Else

            ReDim U.Billing.TimeBilling.TopTx24h(23)
            ReDim U.Billing.TimeBilling.TopRx24h(23)

            For i As Integer = 0 To 23
                U.Billing.TimeBilling.TopTx24h(i) = U.Billing.TopTx
                U.Billing.TimeBilling.TopRx24h(i) = U.Billing.TopRx
            Next

            U.Billing.TimeBilling = GetTimeBilling(TimeList, False, U.Billing.TimeBilling.TopRx24h, U.Billing.TimeBilling.TopTx24h)

        End If

        ' When DOG is empty, the ReadMac_Click handler runs here, before DOG.Text is read into the
        ' personal info below.
        If DOG.Text.Length = 0 Then ReadMac_Click(Me, Nothing)
        '----------------месячные лимиты

        If ML.Tag = 1 Then

            ' When ML.Tag equals 1, the month limit values are read from the Tag properties of
            ' ML's controls, not from their text.
            Dim _MonthLim As String = ML.MonthLimText.Tag
            Dim _Rx As String = ML.RxText.Tag
            Dim _Tx As String = ML.TxText.Tag
            Dim _Pr As String = ML.PriorityText.Tag
            Dim _minRx As String = ML.MinRx.Tag, _minTx As String = ML.MinTx.Tag, _minPr As String = ML.MinPriority.Tag, _ResOn1st As Boolean = ML.ResetTrafficoOn1st.Tag, _BlockOnZero As Boolean = ML.BlockOnZero.Tag

            If ManyUsers Then

                ' In ManyUsers mode with ManyUsersLims.Tag set, every month limit value is taken
                ' from the stored user instead.
                If ManyUsersLims.Tag Then

                    _MonthLim = UsersArray(IND).MonthTrafLimits.MaxMonthTraffic
                    _Rx = UsersArray(IND).MonthTrafLimits.StepRx
                    _Tx = UsersArray(IND).MonthTrafLimits.StepTx
                    _Pr = UsersArray(IND).MonthTrafLimits.StepPriority
                    _minRx = UsersArray(IND).MonthTrafLimits.MinStepedRx
                    _minTx = UsersArray(IND).MonthTrafLimits.MinStepedTx
                    _minPr = UsersArray(IND).MonthTrafLimits.MinStepedPriority
                    _ResOn1st = UsersArray(IND).MonthTrafLimits.ResetTrafficOn1stDayInMonth
                    _BlockOnZero = UsersArray(IND).MonthTrafLimits.BlockOnZero

                End If

            End If

            Dim MonthLimit As New User.MonthLimits(_MonthLim, U, _Rx, _Tx, _Pr, _minRx, _minTx, _minPr, _BlockOnZero, 0, 0)

            ' The month start captured earlier is kept on the new limits object, so building it
            ' does not restart the month.
            MonthLimit.CurMonthStart = CurMonthDateStartC
            MonthLimit.ResetTrafficOn1stDayInMonth = _ResOn1st

            U.MonthTrafLimits = MonthLimit

        End If

        '---------------------------дневные лимиты

        If Not IsNothing(DL.Tag) Then

            ' The Tag is checked for Nothing first, and day limits are rebuilt only when it equals
            ' 1, in the same way as the month limits.
            If DL.Tag = 1 Then

                Dim _DayLim As String = DL.DayLimText.Tag
                Dim _Rx As String = DL.RxText.Tag
                Dim _Tx As String = DL.TxText.Tag
                Dim _Pr As String = DL.PriorityText.Tag
                Dim _BlockOnZero As Boolean = DL.BlockOnZero.Tag

                Dim _minRx As String = DL.MinRx.Tag, _minTx As String = DL.MinTx.Tag, _minPr As String = DL.MinPriority.Tag

                If ManyUsers Then

                    If ManyUsersLims.Tag Then

                        _DayLim = UsersArray(IND).DayTrafLimits.MaxDayTraffic
                        _Rx = UsersArray(IND).DayTrafLimits.StepRx
                        _Tx = UsersArray(IND).DayTrafLimits.StepTx
                        _Pr = UsersArray(IND).DayTrafLimits.StepPriority
                        _minRx = UsersArray(IND).DayTrafLimits.MinStepedRx
                        _minTx = UsersArray(IND).DayTrafLimits.MinStepedTx
                        _minPr = UsersArray(IND).DayTrafLimits.MinStepedPriority
                        _BlockOnZero = UsersArray(IND).DayTrafLimits.BlockOnZero

                    End If

                End If

                Dim DayLimit As New User.DayLimits(_DayLim, U, _Rx, _Tx, _Pr, _minRx, _minTx, _minPr, _BlockOnZero, 0, 0)

                ' The day start captured earlier is carried over to the new day limits object.
                DayLimit.CurDayStart = CurDayDateStartC

                U.DayTrafLimits = DayLimit

            End If

        End If

        ' Personal data is rebuilt only when fewer than two users are selected, so several users
        ' edited at once keep their own personal data.
        If SelectedUsers.Count < 2 Then

            ' Birth and passport dates that do not parse stay at 1900-01-01.
            Dim BornD As Date = New DateTime(1900, 1, 1), PasspD As Date = New DateTime(1900, 1, 1)
            If IsDate(BornDate.Text) Then BornD = CDate(BornDate.Text)
            If IsDate(PassportDate.Text) Then PasspD = CDate(PassportDate.Text)

            ' The last several fields (LS, the addresses, contact person and VAT settings) are
            ' carried over from the user's current personal info, not taken from the form.
            Dim PersonalInfo As New User.PersonalInfo2("", ADR.Text, BornIn.Text, PrimText.Text, ICQ.Text, REK.Text, DOG.Text, "", _
            HomeTel.Text, MobTel.Text, BornD, Principal.Text, Bank.Text, RS.Text, KS.Text, INN.Text, KPP.Text, BIK.Text, OGRN.Text, Prim2Text.Text, _
            Prim3Text.Text, U, ADR2.Text, Skype.Text, Prim4Text.Text, InformText.Text, InformText2.Text, Company.Text, FIO1.Text, FIO.Text, _
            FIO2.Text, PassportVidan.Text, PasspD, PassportCode.Text, PassportSeria.Text, PassportNumber.Text, U.PersonalInfo.LS, U.PersonalInfo.LegalAddress, U.PersonalInfo.MailingAddress, U.PersonalInfo.BillingAddress, U.PersonalInfo.ContactPerson, U.PersonalInfo.VAT, U.PersonalInfo.UseBaseVAT, True)

            ' An empty contract, or one flagged with Bad_Data_Color, is replaced with the first
            ' free contract number.
            If PersonalInfo.Contract.Length = 0 Or DOG.ForeColor = Bad_Data_Color Then PersonalInfo.Contract = GetFirstFreeContract(MTstackF.TemporaryNoSyncStates, 0)

            ' The scan IDs come from the Tag properties of the two buttons, and the user's file
            ' list is carried over from the old personal info.
            PersonalInfo.PassportScanID = Button22.Tag
            PersonalInfo.Address2ScanID = Button23.Tag
            PersonalInfo.UserFiles = U.PersonalInfo.UserFiles

            U.PersonalInfo = PersonalInfo

        End If

        ' The personal speed flag is applied only when ManyUsersLimsPanel.Tag is False.
        If ManyUsersLimsPanel.Tag = False Then U.Billing.UsePersonalSpeed = PersSpeedEnabed

        For i As Integer = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
            Dim spl = Split(U.Autorize.IP_MAC(i)._IP, ".")
            If spl.Length = 4 Then
                U.Autorize.IP_MAC(i)._IP = Int(spl(0)) & "." & Int(spl(1)) & "." & Int(spl(2)) & "." & spl(3)
            End If
        Next

        ' The subscription fee processing time is set to now for every user saved through this
        ' method.
        U.Billing.LastProcessSubscriptionFee = Now

        Return U

    End Function

End Class
End Namespace
