Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        ML = New MonthLims
        DL = New DayPrior
        SelectedUsers = New List(Of User)
        AddintionalIP = New List(Of String)
        AddintionalMAC = New List(Of String)
        AddintionalComments = New List(Of String)
        AddintionalLogins = New List(Of String)
        AddintionalPasss = New List(Of String)
        AddintionalCreationDate = New List(Of Date)
        AddintionalLastactivityDate = New List(Of Date)
        AdditionalGUIDs = New List(Of Long)
        AdditionalIsWhiteIPs = New List(Of Boolean)
        AdditionalIsCallerIDs = New List(Of String)
        Acc_Indixes = New List(Of Integer)
        IP_Comment = ""
        RedFields = New List(Of Long)
        ChangedFields = New List(Of Long)
        ChangedFields2 = New List(Of ChangedFieldInfo)
        Fields = New List(Of User.PersonalInfo2.FieldsAndValues)
        Fields2 = New List(Of User.PersonalInfo2.FieldsAndValues)
        MyFieldsList = New List(Of Settings.Fields)
        MyFieldsList2 = New List(Of Settings.Fields)
        FieldsLayoutList = New List(Of Long)
        DeletedStockFields = New List(Of Long)
        ItemsForFree = New List(Of Object)
        Tickets = New List(Of Object())
        InitServicesLock = New Object
        TTlock = New Object
        Crp = New Crypto
        ' No contract is reserved yet (AddUsr_GetUserInfo frees PrevContract when it is above -1).
        PrevContract = -1
        PrevGroup = ""
        AddressComponents = New List(Of String)(6) {}
        _GUIDforNewUser = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        InitializeComponent()
        FillLists()
    End Sub

    ''' <summary>
    ''' The client the card adds: a new one once the previous one has joined UsersArray.
    ''' </summary>
    Friend Property DDU() As User
        Get
            If IsNothing(_DDU) OrElse UsersArray.Contains(_DDU) Then _DDU = New User
            Return _DDU
        End Get
        Set(value As User)
            _DDU = value
        End Set
    End Property
    Private _DDU As User

    ''' <summary>
    ''' The client U (UsersArray index IND, -1 for a new one) with the card's values.
    ''' </summary>
    Friend Function GetUserInfo(U As User, Optional IND As Integer = -1) As User
        Return AddUsr_GetUserInfo(Me, U, IND)
    End Function

    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        TakeTypedAddress()
        AddUsr_Button1_Click(Me, e)
    End Sub

    ''' <summary>
    ''' Cancel closes the card and sends nothing.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' An address typed in the box stays: the tariff's change no longer fills in a free one.
    ''' </summary>
    Private Sub IpText_KeyDown(sender As Object, e As KeyEventArgs) Handles IpText.KeyDown
        ManualIPChanged = True
    End Sub

    Private Sub SetFieldDate_Click(sender As Object, e As EventArgs) Handles SetFieldDate.Click
        AddUsr_SetFieldDate_Click(Me, e)
    End Sub

    Private Sub ToolStripButton36_Click(sender As Object, e As EventArgs) Handles ToolStripButton36.Click
        Addusr_ToolStripButton36_Click(Me)
    End Sub

    ''' <summary>
    ''' Checks the card before saving and stops at the first bad field: it shows a message,
    ''' selects that field and returns False. A field is bad when its ForeColor is Bad_Data_Color.
    ''' </summary>
    Friend Function CheckInput() As Boolean
        On Error Resume Next
        If UserFrame.Enabled Then
            If NameText.Text.Length = 0 And Me.Visible = True Then
                GetYesOrNo(Strings(8), "", MsgBoxStyle.Exclamation, 3) : NameText.SelectAll() : NameText.Select() : Return False
            ElseIf NameText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                GetYesOrNo(If(NameText.Text.Length >= 3, Strings(297), Strings(298)), "", MsgBoxStyle.Exclamation, 3)
                NameText.SelectAll() : NameText.Select() : Return False
            ElseIf LoginText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                GetYesOrNo(If(LoginText.Text.Length >= 3, Strings(299), Strings(298)), "", MsgBoxStyle.Exclamation, 3)
                LoginText.SelectAll() : LoginText.Select() : Return False
            ElseIf IpText.Text.Length > 0 Then
                If IpText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                    GetYesOrNo(Strings(300), "", MsgBoxStyle.Exclamation, 3)
                    IpText.SelectAll() : IpText.Select() : Return False
                End If
            End If
            If PassText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                GetYesOrNo(Strings(301), "", MsgBoxStyle.Exclamation, 3)
                PassText.SelectAll() : PassText.Select() : Return False
            ElseIf MyParams.UseAgent Or DialIn_.SelectedIndex > 0 Then

            ElseIf IpText.ForeColor = Bad_Data_Color And Me.Visible = True Then
                ' An address a client already has is reported as in use, any other as invalid.
                GetYesOrNo(If(Not IsNothing(FindUserFromIP_old(IpText.Text)), Strings(9), Strings(10)), "", MsgBoxStyle.Exclamation, 3)
                IpText.SelectAll() : IpText.Select() : Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Tells that a required field is empty and stops the save: the message, the tab of the
    ''' personal details the field is on (PersonalTab, -1 for the main part) and the field focused.
    ''' </summary>
    Friend Sub RequiredMessage(Field As Control, Optional PersonalTab As Integer = -1)
        BreakCreation = True
        GetYesOrNo(Strings(1705), "", MsgBoxStyle.Exclamation, 3)
        If PersonalTab > -1 Then PersonalTabControl.SelectedIndex = PersonalTab
        Field.Focus()
    End Sub

    ''' <summary>
    ''' Stores the value being edited for the extra field LastField in the card's field list
    ''' (Fields, stock fields in Fields2): a file or stock choice (NowSetFile) as {text, object,
    ''' count}, a flag as True/False, a list value as its text, others as FieldValueBox's text.
    ''' The field counts as changed (ChangedFields) unless NoChangedMark. CloseEditor hides the
    ''' editor, KeepFocus gives it the focus back, RefreshList redraws the lists.
    ''' </summary>
    Friend Sub SaveFieldValue(Optional CloseEditor As Boolean = True, Optional KeepFocus As Boolean = False, Optional RefreshList As Boolean = False, Optional NoChangedMark As Boolean = False)
        Try
            If IsNothing(LastField) Then Exit Sub
            Dim Value As Object
            If NowSetFile Then
                NowSetFile = False
                If LastField.FieldType = FieldTypeInfo.Stock AndAlso Not IsNothing(LastType) AndAlso Not LastType.Countable Then
                    Value = New Object() {WaitValue, WaitValue2, WaitValue3}
                Else
                    Value = New Object() {WaitValue, WaitValue2}
                End If
            ElseIf LastField.FieldType = FieldTypeInfo.FlagValue Then
                Value = FlagValue.Checked
            ElseIf LastField.FieldType = FieldTypeInfo.ListValue Then
                Value = DropdownValueBox.Text
            Else
                Value = FieldValueBox.Text
            End If
            Dim List = If(LastField.FieldType = FieldTypeInfo.Stock, Fields2, Fields)
            Dim FAV = FindIndexCore.FindFieldInList(List, LastField.GUID)
            If IsNothing(FAV) Then
                List.Add(New User.PersonalInfo2.FieldsAndValues(LastField.GUID, Value, LastField.FieldType))
            Else
                FAV.FieldValue = Value
            End If
            If Not NoChangedMark AndAlso ChangedFields.IndexOf(LastField.GUID) < 0 Then ChangedFields.Add(LastField.GUID)
            If RefreshList Then
                FieldsList.Invalidate()
                FieldsList2.Invalidate()
            End If
            If CloseEditor Then
                NowFieldEdit = False
                FieldValueBox.Visible = False
                FlagValue.Visible = False
                DropdownValueBox.Visible = False
                SetFieldDate.Visible = False
            ElseIf KeepFocus Then
                FieldValueBox.Focus()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Frees the pool entry of the previous address (IpText.Tag) and marks the current one
    ''' occupied. An address not in the pool is ignored.
    ''' </summary>
    Friend Sub ChangePool()
        Try
            If Not IsNothing(DHCP_POOL) Then
                Dim i = FindIndexCore.FindPoolIndex(CStr(IpText.Tag))
                If i > -1 Then DHCP_POOL.Item(i).Status = False
                i = FindIndexCore.FindPoolIndex(IpText.Text)
                If i > -1 Then DHCP_POOL.Item(i).Status = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Highlights the limit buttons when a day or month limit applies to the one client shown,
    ''' and shows the number of its files.
    ''' </summary>
    Friend Sub AddUsr_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        On Error Resume Next
        If SelectedUsers.Count = 1 Then
            Dim dayLim As Integer = If(DL.DayLimText.Text.Length = 0, SelectedUsers(0).DayTrafLimits.MaxDayTraffic, DL.DayLimText.Text)
            Dim monthLim As Integer = If(ML.MonthLimText.Text.Length = 0, SelectedUsers(0).MonthTrafLimits.MaxMonthTraffic, ML.MonthLimText.Text)
            Button6.BackColor = If(dayLim > 0, SystemColors.Info, SystemColors.ButtonFace)
            Button5.BackColor = If(monthLim > 0, SystemColors.Info, SystemColors.ButtonFace)
            If SelectedUsers(0).PersonalInfo.UserFiles.Count > 0 Then
                FilesAndObjects.Text = "   " & Strings(1237) & " (" & SelectedUsers(0).PersonalInfo.UserFiles.Count & ")"
                FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Info)
            Else
                FilesAndObjects.Text = "   " & Strings(1237)
                FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Control)
            End If
        Else
            Button6.BackColor = SystemColors.ButtonFace
            Button5.BackColor = SystemColors.ButtonFace
        End If
        DOG.MaxLength = MyParams.ClientContractLen
    End Sub

    ''' <summary>
    ''' The tariff was changed: a new client gets the first free address of the group's or the
    ''' tariff's pool (when addresses are generated and none was typed), and the limit panels
    ''' follow the tariff's limits.
    ''' </summary>
    Friend Sub GroupsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TarifsBOX.SelectedIndexChanged
        On Error Resume Next
        If IsNothing(Tag) Then Tag = 0
        If PrevGroup.Length = 0 Then PrevGroup = TarifsBOX.Text
        Dim Tariff As Settings.TarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
        Dim Group As Settings.GroupInfo = FindGroupIndex(GroupsBOX.Text)
        If Tag = 0 AndAlso MyParams.BillParams.GenCrendalsIP AndAlso Not ManualIPChanged Then
            Dim pool As Long = 0
            Dim StandInfo As Settings.TarifInfo = If(Tariff, NullTarif)
            Dim GroupState As Settings.GroupInfo = If(Group, NullGroup)
            If DialIn_.SelectedIndex > 1 Then
                If GroupState.LinkedPoolGUID2 > 9999 Then
                    pool = GroupState.LinkedPoolGUID2
                ElseIf StandInfo.LinkedPoolGUID2 > 9999 Then
                    pool = StandInfo.LinkedPoolGUID2
                End If
            Else
                If GroupState.LinkedPoolGUID > 9999 Then
                    pool = GroupState.LinkedPoolGUID
                ElseIf StandInfo.LinkedPoolGUID > 9999 Then
                    pool = StandInfo.LinkedPoolGUID
                End If
            End If
            If Not MyParams.GenIPifSelectInGroup Or pool > 9999 Then
                IpText.Text = GetFirstFreeIP(True, pool, 0, Nothing, Nothing, Group, "", -1, DialIn_.SelectedIndex > 1)
            Else
                IpText.Text = ""
            End If
        End If
        Dim Limits As Boolean = Not IsNothing(Tariff) AndAlso Tariff.LimitsOnOFF
        LimitsPanel.Visible = Limits
        LimitsPanel2.Visible = Limits
        LimitsPanel3.Visible = Limits
        GroupsTimeLimitsPanel.Visible = Limits
        ' A group's default interface comes before the tariff's.
        Dim defInterface As String = ""
        If Not IsNothing(Tariff) Then defInterface = Tariff.DefInterface
        If Not IsNothing(Group) AndAlso Group.DefInterface.Length > 0 Then defInterface = Group.DefInterface
        If defInterface.Length > 0 Then Interfaces.Text = defInterface
    End Sub

    ''' <summary>
    ''' Fills the personal details from the one client shown (the first of SelectedUsers), or,
    ''' for a new client, empties them and puts the contract prefix of its group or tariff.
    ''' </summary>
    Friend Sub ShowPersonalInfo()
        On Error Resume Next
        Dim U As User = Nothing
        If SelectedUsers.Count > 0 AndAlso UsersArray.IndexOf(SelectedUsers(0)) > -1 Then U = SelectedUsers(0)
        Dim P As User.PersonalInfo2 = If(IsNothing(U), (New User).PersonalInfo, U.PersonalInfo)
        Dim Pref As String = ""
        If IsNothing(U) Then
            Dim tt As Settings.TarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
            Dim gg As Settings.GroupInfo = FindGroupIndex(GroupsBOX.Text)
            If Not IsNothing(tt) Then Pref = tt.ContractPreffix
            If Not IsNothing(gg) AndAlso gg.ContractPreffix.Length > 0 Then Pref = gg.ContractPreffix
        Else
            Pref = U.Billing.MyContractPreffix
        End If
        Dim Contract As String = If(IsNothing(U), "", P.ContractWithoutPreffix)
        DOG.Tag = Contract
        If Tag = 1 Or Contract.Length > 0 Then DOG.Text = Contract
        ContractPreffix.Text = Pref
        For Each Pair In New Object()() {
                New Object() {ADR, P.Address}, New Object() {ADR2, P.Address2}, New Object() {PrimText, P.Comments},
                New Object() {Prim2Text, P.Comments2}, New Object() {Prim3Text, P.Comments3}, New Object() {Prim4Text, P.Comments4},
                New Object() {InformText, P.Inform}, New Object() {InformText2, P.Inform2}, New Object() {Telegram, P.Telegram},
                New Object() {WhatsApp, P.WhatsApp}, New Object() {MAX, P.MAX}, New Object() {REK, P.Mail},
                New Object() {HomeTel, P.HomeTel}, New Object() {MobTel, P.MobileTel}, New Object() {BornIn, P.BornIn},
                New Object() {BornDate, If(IsNothing(U) OrElse P.BornDate.Year = 1900, "", CStr(P.BornDate))},
                New Object() {PassportVidan, P.PassportVidan},
                New Object() {PassportDate, If(IsNothing(U) OrElse P.PassportDate.Year = 1900, "", CStr(P.PassportDate))},
                New Object() {PassportCode, P.PassportCode}, New Object() {PassportSeria, P.PassportSeria},
                New Object() {PassportNumber, P.PassportNumber}, New Object() {Company, P.Company},
                New Object() {FIO, P.Surname}, New Object() {FIO1, P.Name}, New Object() {FIO2, P.MiddleName},
                New Object() {Principal, P.Principal}, New Object() {Bank, P.Bank}, New Object() {RS, P.RS},
                New Object() {KS, P.KS}, New Object() {INN, P.INN}, New Object() {KPP, P.KPP}, New Object() {BIK, P.BIK},
                New Object() {OGRN, P.OGRN}, New Object() {LS, P.LS}, New Object() {LegalAddress, P.LegalAddress},
                New Object() {MailingAddress, P.MailingAddress}, New Object() {BillingAddress, P.BillingAddress},
                New Object() {ContactPerson, P.ContactPerson},
                New Object() {ZIP_CODE, If(IsNothing(U) OrElse P.ZIP_CODE = 0, "", CStr(P.ZIP_CODE))}}
            Dim Box As TextBox = Pair(0)
            Box.Text = If(Pair(1), "")
            Box.Tag = Box.Text
        Next
        VAT.Text = If(IsNothing(U), CStr(MyParams.GlobalVAT), CStr(P.VAT))
        UseBaseVAT.Checked = IsNothing(U) OrElse P.UseBaseVAT
        Button22.Tag = If(IsNothing(U), -1, P.PassportScanID)
        Button23.Tag = If(IsNothing(U), -1, P.Address2ScanID)
        ' A new client's addresses start with the city of the previous one.
        If Tag = 0 AndAlso MyParams.PrevCityName.Trim.Length > 3 Then
            ADR.Text = MyParams.PrevCityName & ", " : ADR.Tag = ADR.Text
            ADR2.Text = MyParams.PrevCityName & ", " : ADR2.Tag = ADR2.Text
        End If
    End Sub

    ''' <summary>
    ''' Puts the next free contract number (GetFirstFreeContract) in DOG; ContractN moves on with
    ''' each click, and past 999 nothing happens. With LoginEqContract the number becomes the
    ''' login too, skipping numbers that are another client's login (or name, when the login was
    ''' the name). A master account gets no contract number.
    ''' </summary>
    Friend Sub ReadMac_Click(sender As Object, e As EventArgs) Handles RefContract.Click
        On Error Resume Next
        If SelectedUsers.Count > 0 AndAlso SelectedUsers(0).Billing.IsMaster Then
            DOG.Text = ""
            Exit Sub
        End If
        Dim bNoName As Boolean = (LoginText.Text = NameText.Text)
        Dim s As String = ""
        Do
            If ContractN > 999 Then Exit Sub
            s = CStr(GetFirstFreeContract(False, ContractN))
            ContractN += 1
            If Not MyParams.LoginEqContract Or s = LoginText.Text Then Exit Do
            If Not IsNothing(FindUSRindex2(s, -1, False, 0)) Then
                ContractN += 1
            ElseIf Not bNoName Then
                LoginText.Text = s
                Exit Do
            ElseIf Not IsNothing(FindUSRindex(s, False, -1, False)) Then
                ContractN += 1
            Else
                NameText.Text = LoginText.Text
                LoginText.Text = s
                Exit Do
            End If
        Loop
        DOG.Text = s
    End Sub

    Friend Sub TariffLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles TariffLabel.LinkClicked
        OpenList(TarifsBOX)
    End Sub

    Friend Sub GroupLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles GroupLabel.LinkClicked
        OpenList(GroupsBOX)
    End Sub

    Friend Sub MoneyAccLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles MoneyAccLabel.LinkClicked
        OpenList(MoneyAccountsBOX)
    End Sub

    ''' <summary>
    ''' Shows the address on the first tab of the personal details.
    ''' </summary>
    Friend Sub ADR_LBL_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles ADR_LBL.LinkClicked
        PersonalTabControl.SelectedIndex = 0
        ADR.Select()
    End Sub

    ''' <summary>
    ''' Drops the client's tickets read so far, so they are read again.
    ''' </summary>
    Friend Sub ToolStripButton6_Click(sender As Object, e As EventArgs) Handles ToolStripButton6.Click
        SyncLock TTlock
            Tickets.Clear()
            TicketsList.VirtualListSize = 0
            Loadedtickets = False
        End SyncLock
    End Sub

End Class
