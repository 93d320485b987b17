Partial Friend Class MainForm
    Inherits Form

    ''' <summary>
    ''' Opens the client card (AddUsr) for the clients at these UsersArray indexes; indexes outside
    ''' UsersArray are skipped. Tag 1 is the edit mode. One client fills the card; several are
    ''' edited together (ManyUsers), where a DarkGray field and the panels' Tag True keep each
    ''' client's own value. Modal opens the card with ShowDialog.
    ''' </summary>
    Friend Sub EditUSR(USRindexes() As Integer, Optional Modal As Boolean = False, Optional FromLog As Boolean = False)
        Try
            Dim Users As New List(Of User)
            For Each I As Integer In USRindexes
                If I > -1 AndAlso I < UsersArray.Count Then Users.Add(UsersArray(I))
            Next
            If Users.Count = 0 Then Exit Sub
            Dim FRM As New AddUsr
            FRM.Tag = 1
            FRM.SelectedUsers = Users
            FRM.ManyUsers = Users.Count > 1
            Dim U As User = Users(0)
            FRM.FillLists(U)
            If FRM.ManyUsers Then
                FRM.UserFrame.Enabled = False
                FRM.ManyUsersDatesPanel.Tag = True
                FRM.ManyUsersLimsPanel.Tag = True
                For Each C As Control In New Control() {FRM.TarifsBOX, FRM.GroupsBOX, FRM.MoneyAccountsBOX, FRM.PriorityBOX, FRM.DialIn_, FRM.Interfaces, FRM.OnOff, FRM.IsWhiteIP}
                    C.ForeColor = Color.DarkGray
                Next
            Else
                FRM.ManyUsersDatesPanel.Tag = False
                FRM.ManyUsersLimsPanel.Tag = False
                FRM.NameText.Text = U.Autorize.Client
                FRM.LoginText.Text = U.Autorize.Login
                FRM.PassText.Text = U.Autorize.Pass
                ' The first address is in the card's own boxes, the others in its Addintional lists.
                For N As Integer = 0 To U.Autorize.IP_MAC.Count - 1
                    Dim IPM As Settings.IP_MAC_Info = U.Autorize.IP_MAC(N)
                    If N = 0 Then
                        FRM.IpText.Text = IPM.IP
                        FRM.IpText.Tag = IPM.IP
                        FRM.MacText.Text = IPM.MAC
                        FRM.IP_Comment = IPM.Comment
                        FRM.IsWhiteIP.Checked = IPM.IsWhiteIP
                        FRM.CallerID.Text = IPM.CallerID
                    Else
                        FRM.AddintionalIP.Add(IPM.IP)
                        FRM.AddintionalMAC.Add(IPM.MAC)
                        FRM.AddintionalComments.Add(IPM.Comment)
                        FRM.AddintionalCreationDate.Add(IPM.CreationDate)
                        FRM.AddintionalLogins.Add(IPM.AdditionalCrendential.Login)
                        FRM.AddintionalPasss.Add(IPM.AdditionalCrendential.Pass)
                        FRM.Acc_Indixes.Add(IPM.Acc_index)
                        FRM.AdditionalGUIDs.Add(IPM.GUID)
                        FRM.AdditionalIsWhiteIPs.Add(IPM.IsWhiteIP)
                        FRM.AdditionalIsCallerIDs.Add(IPM.CallerID)
                    End If
                Next
                FRM.DataText1.Text = U.Autorize.Date1
                FRM.DataText2.Text = U.Autorize.Date2
                FRM.OnOff.Checked = U.Autorize.Enabled
                FRM.Locked.Checked = U.Billing.Locked
                FRM.PriorityBOX.Text = U.Billing.Priority
                FRM.Interfaces.Text = U.Autorize.InterfaseName
                FRM.PersSpeedEnabed = U.Billing.UsePersonalSpeed
                ' DialIn_: 0 an address, 1 HotSpot, 2 and on the PPP kinds by name.
                If U.Autorize.DialIn Then
                    FRM.DialIn_.Text = U.Autorize.DialInName
                ElseIf FRM.DialIn_.Items.Count > 1 Then
                    FRM.DialIn_.SelectedIndex = If(U.Autorize.HotSpot, 1, 0)
                End If
                For Each FAV As User.PersonalInfo2.FieldsAndValues In U.PersonalInfo.Fields
                    If FAV.FieldType = FieldTypeInfo.Stock Then FRM.Fields2.Add(FAV.Clone) Else FRM.Fields.Add(FAV.Clone)
                Next
                FRM.ADR_LBL.Tag = U.PersonalInfo.AddressComponents.Clone
                FRM.ADR_LBL.Text = If(U.PersonalInfo.Address.Length > 0, U.PersonalInfo.Address, Strings(1584))
            End If
            FRM.TarifsBOX.Text = U.Billing.Tarif.Name
            FRM.GroupsBOX.Text = U.Billing.Group.Name
            If Not IsNothing(U.Billing.MoneyAccountObj) Then FRM.MoneyAccountsBOX.Text = U.Billing.MoneyAccountObj.Name
            FRM.ShowPersonalInfo()
            If Modal Then
                FRM.ShowDialog()
            Else
                FRM.Show()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the top-up window (MoneyOrDays) for the clients at these UsersArray indexes; indexes
    ''' outside UsersArray are skipped.
    ''' </summary>
    Friend Sub AddCashLocal(USRindexes() As Integer)
        Dim Users As New List(Of User)
        For Each I As Integer In USRindexes
            If I > -1 AndAlso I < UsersArray.Count Then Users.Add(UsersArray(I))
        Next
        AddCashLocal(Users)
    End Sub

    ''' <summary>
    ''' Opens the top-up window (MoneyOrDays) for these clients. The window adds the money or days
    ''' itself.
    ''' </summary>
    Friend Sub AddCashLocal(Users As List(Of User))
        Try
            If Users.Count = 0 Then Exit Sub
            Dim FRM As New MoneyOrDays
            FRM.SelectedUsers = New List(Of String)
            FRM.SelectedUsers2 = New List(Of User)
            For Each U As User In Users
                FRM.SelectedUsers.Add(U.Autorize.Client)
                FRM.SelectedUsers2.Add(U)
            Next
            FRM.ShowDialog()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

End Class
