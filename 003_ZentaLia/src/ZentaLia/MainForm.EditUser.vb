Partial Class MainForm

    ''' <summary>
    ''' Watches the client list's scrolling (the field watcher).
    ''' </summary>
    Friend Class ListViewScrollWatcher
    End Class

    ''' <summary>
    ''' Intercepts the client list's scroll messages (the field interceptor).
    ''' </summary>
    Friend Class ListViewScrollInterceptor
    End Class

    ''' <summary>
    ''' Opens the client card (AddUsr) for the clients at these UsersArray indexes: Tag 1 is the
    ''' edit mode, and several clients are edited together (ManyUsers), where a DarkGray field
    ''' keeps each client's stored value. Indexes outside UsersArray are skipped. Modal opens the
    ''' card with ShowDialog, so a caller that is itself a dialog gets it on top.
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
            If FRM.ManyUsers Then
                FRM.UserFrame.Enabled = False
                FRM.ManyUsersDatesPanel.Tag = True
                FRM.TarifsBOX.ForeColor = Color.DarkGray
                FRM.GroupsBOX.ForeColor = Color.DarkGray
                FRM.PriorityBOX.ForeColor = Color.DarkGray
                FRM.DialIn_.ForeColor = Color.DarkGray
                FRM.OnOff.ForeColor = Color.DarkGray
            Else
                FRM.NameText.Tag = U.Autorize.Client
                FRM.NameText.Text = U.Autorize.Client
                FRM.LoginText.Tag = U.Autorize.Login
                FRM.LoginText.Text = U.Autorize.Login
                FRM.PassText.Text = U.Autorize.Pass
                ' The first address is in the card's own boxes, the others in its Addintional lists.
                For N As Integer = 0 To U.Autorize.IP_MAC.Count - 1
                    Dim IPM As Settings.IP_MAC_Info = U.Autorize.IP_MAC(N)
                    If N = 0 Then
                        FRM.IpText.Text = IPM.IP
                        FRM.IpText.Tag = FRM.IpText.Text
                        FRM.MacText.Text = IPM.MAC
                        FRM.IP_Comment = IPM.Comment
                    Else
                        FRM.AddintionalIP.Add(IPM.IP)
                        FRM.AddintionalMAC.Add(IPM.MAC)
                        FRM.AddintionalComments.Add(IPM.Comment)
                        FRM.AddintionalCreationDate.Add(IPM.CreationDate)
                        FRM.AddintionalLastactivityDate.Add(IPM.LastActiveTime)
                        FRM.AddintionalLogins.Add(IPM.AdditionalCrendential.Login)
                        FRM.AddintionalPasss.Add(IPM.AdditionalCrendential.Pass)
                        FRM.Acc_Indixes.Add(IPM.Acc_index)
                        FRM.AdditionalGUIDs.Add(IPM.GUID)
                    End If
                Next
                FRM.DataText1.Text = U.Autorize.Date1
                FRM.DataText2.Text = U.Autorize.Date2
                FRM.OnOff.Checked = U.Autorize.Enabled
            End If
            FRM.TarifsBOX.Text = U.Billing.Tarif.Name
            FRM.GroupsBOX.Text = U.Billing.Group.Name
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
    ''' outside UsersArray are skipped. The window adds the money or days itself.
    ''' </summary>
    Friend Sub AddCashLocal(USRindexes() As Integer)
        Try
            Dim FRM As New MoneyOrDays
            FRM.SelectedUsers = New List(Of String)
            FRM.SelectedUsers2 = New List(Of User)
            For Each I As Integer In USRindexes
                If I > -1 AndAlso I < UsersArray.Count Then
                    FRM.SelectedUsers.Add(UsersArray(I).Autorize.Client)
                    FRM.SelectedUsers2.Add(UsersArray(I))
                End If
            Next
            If FRM.SelectedUsers2.Count = 0 Then Exit Sub
            FRM.ShowDialog()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the client card with the next free name and login (GetFirstLogin) and a random
    ''' password of the configured length and characters, as the card's own buttons do one by one.
    ''' </summary>
    Friend Sub GenNewCrendals(FRM As AddUsr, ByRef NumOfLogin As Integer)
        Try
            NumOfLogin += 1
            Dim Crendals() As String = GetFirstLogin(NumOfLogin)
            FRM.NameText.Text = Crendals(0)
            FRM.LoginText.Text = Crendals(1)
            FRM.PassText.Text = GetRandomString(MyParams.PassLenght, MyParams.CharsToLogin)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The tool strip's settings button (the other windows call it to send the operator to the
    ''' settings).
    ''' </summary>
    Friend Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1_777.Click
        ShowSettings()
    End Sub

End Class
