''' <summary>
''' The ticket window of the client window's tickets list. The caller fills the fields from the
''' first selected ticket, shows the window and, after OK, writes the fields back to every selected
''' ticket; with several tickets a grey field is left as each ticket has it, and a field the user
''' touches turns black. OKButton closes (MeStatus) or reopens the selected tickets at once.
''' </summary>
Partial Friend Class TicketEdit
    Inherits Form

    Friend LastUsrTel As String = ""
    Friend SQLobj As SQL
    ''' <summary>
    ''' The tickets list of the client window; its selected rows are the tickets edited.
    ''' </summary>
    Friend BackLink As ListView
    ''' <summary>
    ''' True when the tickets are open, so that OKButton closes them; False reopens them.
    ''' </summary>
    Friend MeStatus As Boolean
    Friend ChangedComment As Boolean
    Friend ChangedComment2 As Boolean
    ''' <summary>
    ''' Holds the ticket's files (PersonalInfo.UserFiles) while the window is open.
    ''' </summary>
    Friend NewUsr As User
    Friend TicketID As Long

    Public Sub New()
        InitializeComponent()
        ' The three fixed ticket types come first; the caller adds the configured ones after them.
        Theme.Items.AddRange(New Object() {Strings(812), Strings(1057), Strings(1058)})
    End Sub

    Private Sub TicketEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
            ClientsLabel.Text = Strings(709) & ":"
            ThemeLabel.Text = Strings(856)
            MasterLabel.Text = Strings(857)
            AddressLabel.Text = Strings(815)
            TextLabel.Text = Strings(1105)
            CommentLabel.Text = Strings(1104) & ":"
            Comment2Label.Text = Strings(522) & ":"
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the alert time: the date in the calendar, the hours and minutes in HH and MM.
    ''' </summary>
    Friend Sub SetTime(AlertDate As Date)
        MonthCalendar1.SetDate(AlertDate.Date)
        HH.Text = AlertDate.Hour.ToString("00")
        MM.Text = AlertDate.Minute.ToString("00")
    End Sub

    ''' <summary>
    ''' Closes the selected tickets (or reopens them when MeStatus is False) and ends the window
    ''' with OK, so that the caller also saves the other fields.
    ''' </summary>
    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Try
            Dim NoClosing As Boolean = False
            If Not CheckDB(SQLobj, NoClosing) Then Exit Sub
            ' A row's Tag is its ticket's id (the tickets window) or the ticket's values with the id
            ' at 11 (the client card's list).
            For Each i As Integer In BackLink.SelectedIndices
                Dim Itm As ListViewItem = BackLink.Items(i)
                SQLobj.ExecuteSQLparams("UPDATE `tickets` SET `ticketstatus` = @p0, `closedate` = @p1 WHERE `id` = @p2;", False, If(MeStatus, 1, 0), Now.ToString("yyyy-MM-dd HH:mm:ss"), If(IsArray(Itm.Tag), Itm.Tag(11), Itm.Tag))
            Next
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' With several tickets the comment is covered by a button; pressing it lets the comment be
    ''' written to all of them.
    ''' </summary>
    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        ChangedComment = True
        ManyUsersPanel.Visible = False
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ChangedComment2 = True
        ManyUsersPanel2.Visible = False
    End Sub

    Private Sub Field_Touched(sender As Object, e As EventArgs) Handles ClientsBOX.MouseDown, ClientsBOX.KeyDown, Master.MouseDown, Master.KeyDown, Theme.MouseDown, Theme.KeyDown, Address.MouseDown, Address.KeyDown
        CType(sender, Control).ForeColor = Color.Black
    End Sub

    Private Sub ClientsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ClientsBOX.SelectedIndexChanged
        Try
            If ClientsBOX.Text.Length = 0 Then Exit Sub
            Dim Usr As User = FindIndexCore.FindUSRindex(ClientsBOX.Text, False, -1, False)
            If Not IsNothing(Usr) Then
                Contract.Text = Usr.PersonalInfo.Contract
                If Address.Text.Length = 0 Then Address.Text = Usr.PersonalInfo.Address
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Class
