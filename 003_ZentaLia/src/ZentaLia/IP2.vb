' Runs a dialog for entering an extra IP address for a user, plus an optional second address or
' range end, a MAC and a login, on behalf of the AddIP form reached through BackLink. Each
' TextChanged handler first runs a shared Core check (CheckIP, CheckMAC or CheckLogin), which
' colors the box. If the box is still good, the handler then marks it bad when the value clashes
' with the owning AddUsr form or with AddIP's extra lists. The box colors are the only validation
' state: Button1, FormClosing and Button2's search loop all read IpText.ForeColor. A 10 ms timer
' lets Ctrl+Enter confirm while the dialog is the foreground window.
Imports ZentaLia.FindIndexCore

Namespace ZentaLia
Friend Class IP2
    ''' <summary>
    ''' Parent AddIP form; its own BackLink supplies the tarif box, group box, selected users and IP
    ''' generator, and its Owner is treated as the AddUsr form.
    ''' </summary>
    Friend BackLink As AddIP

    Private Sub IpText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IpText.KeyPress
        Core.CheckMyIP(sender, e)
    End Sub

    Private Sub IpText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IpText.TextChanged
        Try
            ' With no Tag set the handler does nothing; text equal to the Tag counts as the
            ' unchanged starting value and is marked good without further checks.
            If IsNothing(IpText.Tag) Then Exit Sub
            If IpText.Text = IpText.Tag Then IpText.ForeColor = Core.Good_Data_Color : Exit Sub
            Dim TarifIndex = FindTarifIndex(Me.BackLink.BackLink.TarifsBOX.Text, False, Nothing)
            Dim IndexT As Integer = -1
            ' The tik index comes from the tarif named in the tarif box and stays -1 when no tarif
            ' matches.
            If Not IsNothing(TarifIndex) Then IndexT = FindIndexCore.FindTikIndex(TarifIndex.LinkedToTik, 0, True)
            Dim indexU As Integer = -1
            If BackLink.BackLink.SelectedUsers.Count > 0 Then indexU = Core.UsersArray.IndexOf(BackLink.BackLink.SelectedUsers.Item(0))
            ' rowsel starts at 99 when no IP row is selected; either way it indexes AccIndixes and
            ' that value plus one goes to CheckIP, so row 2 with AccIndixes(2) = 5 passes 6.
            Dim rowsel As Integer = 99
            If BackLink.IPList.SelectedIndices.Count > 0 Then rowsel = BackLink.IPList.SelectedIndices.Item(0)
            rowsel = BackLink.AccIndixes(rowsel) + 1
            CheckIP(sender, False, IndexT, indexU, Not CrendentialsPanel.Visible, rowsel)
            If IpText.ForeColor <> Core.Bad_Data_Color Then
                Try
                    For K As Integer = 0 To BackLink.IPList.Items.Count - 1
                        ' Button1.Tag holds the list index of the row being edited, so keeping
                        ' that row's own address is not counted as a duplicate.
                        If Button1.Tag <> K Then
                            If BackLink.IPList.Items(K).Text = IpText.Text Then
                                IpText.ForeColor = Core.Bad_Data_Color
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If
            If IpText.Text.Length > 6 AndAlso (IpText.Text.Contains("-") And IpText2.Enabled) Then
                Dim str() As String = Split(IpText.Text, "-")
                IpText.Text = str(0).Trim
                IpText2.Text = str(1).Trim
                IpText2.Focus()
            End If

            If sender.forecolor.ToArgb = Core.Good_Data_Color.ToArgb Then
                Try
                    ' The cast to AddUsr throws when the owner is another form type; the empty
                    ' Catch then leaves the color unchanged.
                    If sender.text = CType(BackLink.Owner, AddUsr).IpText.Text.Trim Then
                        sender.forecolor = Core.Bad_Data_Color
                        Exit Sub
                    End If
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub
   

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If IpText.ForeColor.ToArgb = Core.Bad_Data_Color.ToArgb Then
            MsgBox(Core.Strings.Item(300), MsgBoxStyle.Exclamation)
            IpText.Focus()
            Exit Sub
        End If
        ' When the second address is disabled, its text is set to "0" before the dialog returns
        ' OK.
        If Not IpText2.Enabled Then IpText2.Text = 0
        ' Setting DialogResult closes the form; FormClosing repeats the bad-color check and
        ' cancels the close if it fails.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub IP2_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Every added control reapplies the global lock, so the form is disabled while Core.Locked
        ' is True.
        Me.Enabled = Not Core.Locked
    End Sub

    Private Sub IP2_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.OK And IpText.ForeColor.ToArgb = Core.Bad_Data_Color.ToArgb Then
            e.Cancel = True
        End If
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub IP2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing the Enter flag here stops an Enter press made before the dialog opened from
        ' confirming it on the first tick.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub IP2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Timer1.Enabled = Me.Visible
    End Sub

    Private Sub IpText2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IpText2.KeyPress
        Core.CheckMyIP(sender, e)
    End Sub

    Private Sub IpText2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IpText2.TextChanged
        If IpText2.Text = IpText2.Tag Then IpText2.ForeColor = Core.Good_Data_Color : Exit Sub
        ' The second address is checked against the tik index worked out in IP2_Shown, not against
        ' the tarif box that IpText uses.
        CheckIP(sender, False, TikInd, -1, False, -1)
        If IpText2.ForeColor <> Core.Bad_Data_Color Then
            ' Item with a string argument looks up a list item by its key, so a non-Nothing result
            ' means the address is already a key in the owner's list.
            If Not IsNothing(CType(Owner, AddIP).IPList.Items.Item(IpText2.Text)) Then
                IpText2.ForeColor = Core.Bad_Data_Color
            End If
        End If
        ' A second address and a MAC exclude each other: MAC entry and reading are enabled only
        ' while IpText2 is empty, and MacText_TextChanged does the reverse.
        MacText.Enabled = IpText2.Text.Length = 0
        Button2.Enabled = MacText.Enabled
        ReadMac.Enabled = MacText.Enabled

        If sender.forecolor.ToArgb = Core.Good_Data_Color.ToArgb Then
            Try
                If sender.text = CType(BackLink.Owner, AddUsr).IpText.Text.Trim Then
                    sender.forecolor = Core.Bad_Data_Color
                    Exit Sub
                End If
                If BackLink.AddintionalIP.IndexOf(sender.text.trim) >= 0 Then
                    sender.forecolor = Core.Bad_Data_Color
                    Exit Sub
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub IP2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
    End Sub

    ''' <summary>
    ''' Holds the tik index for the user whose UsersArray index is in Me.Tag; it stays -1 when Tag
    ''' is not numeric, is out of range, or that user's tarif has an empty name.
    ''' </summary>
    Private TikInd As Integer = -1

    Private Sub IP2_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        If CheckNumeric(Me.Tag) Then
            If Me.Tag >= 0 And Me.Tag < UsersArray.Count Then
                If UsersArray.Item(Me.Tag).Billing.Tarif.Name.Length > 0 Then
                    TikInd = FindTikIndex(UsersArray.Item(Me.Tag).Billing.Tarif.LinkedToTik, 0, True)
                End If
            End If
        End If
    End Sub

    Public Sub New()
        Core.SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора формы Windows Forms.
        InitializeComponent()

    End Sub

    Private Sub MacText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MacText.KeyPress
        Core.CheckMyMAC(sender, e)
    End Sub

    Private Sub MacText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MacText.TextChanged
        IpText2.Enabled = (MacText.Text.Length = 0)
        Dim TarifIndex = FindTarifIndex(Me.BackLink.BackLink.TarifsBOX.Text, False, Nothing)
        Dim IndexT As Integer = -1
        If Not IsNothing(TarifIndex) Then IndexT = FindIndexCore.FindTikIndex(TarifIndex.LinkedToTik, 0, True)
        CheckMAC(sender, 0, IndexT, False)
        ' AddintionalMAC2 is rebuilt on every change as colon-free copies of AddintionalMAC, so
        ' 00:1A:2B:3C:4D:5E and 001A2B3C4D5E compare equal.
        BackLink.AddintionalMAC2.Clear()
        For i As Integer = 0 To BackLink.AddintionalMAC.Count - 1
            BackLink.AddintionalMAC2.Add(BackLink.AddintionalMAC.Item(i).Replace(":", ""))
        Next

        If sender.forecolor.ToArgb = Core.Good_Data_Color.ToArgb Then
            Try
                If sender.text.Trim.Replace(":", "") = CType(BackLink.Owner, AddUsr).MacText.Text.Trim.Replace(":", "") Then
                    sender.forecolor = Core.Bad_Data_Color
                    Exit Sub
                End If
                ' A listed MAC is a clash only when it differs from the Tag, the starting value.
                ' The Tag comparison ignores case, while the list lookup does not.
                If BackLink.AddintionalMAC2.IndexOf(sender.text.trim.Replace(":", "")) >= 0 _
                    And sender.text.Replace(":", "").toupper <> sender.tag.Replace(":", "").toupper Then
                    sender.forecolor = Core.Bad_Data_Color
                    Exit Sub
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub ReadMac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadMac.Click
        Try
            Dim IndexU As Integer = -1
            If BackLink.BackLink.SelectedUsers.Count > 0 Then IndexU = Core.UsersArray.IndexOf(BackLink.BackLink.SelectedUsers.Item(0))
            Dim User As User
            ' The tarif, group and ShortGUID set below are applied to the object returned by
            ' Clone, or to a new User when no user is selected.
            If IndexU > -1 Then
                User = Core.UsersArray.Item(IndexU).Clone
            Else
                User = New User
            End If
            With User.Autorize
                .ShortGUID = Core.GetRandomString(12, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            End With
            Dim TarifIndex = FindTarifIndex(Me.BackLink.BackLink.TarifsBOX.Text, False, Nothing)
            If Not IsNothing(TarifIndex) Then User.Billing.Tarif = TarifIndex
            Dim GroupIndex = FindGroupIndex(Me.BackLink.BackLink.GroupsBOX.Text)
            If Not IsNothing(GroupIndex) Then User.Billing.Group = GroupIndex
            ' The MAC is read for the address in IpText using the prepared user; writing it to
            ' MacText runs that box's own checks.
            MacText.Text = Core.GetMac(IpText.Text, User, True, Nothing)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try

    End Sub

    Private Sub LoginText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoginText.TextChanged
        CheckLogin(sender, -1)
        If sender.forecolor.ToArgb = Core.Good_Data_Color.ToArgb Then
            Try
                ' The owner's login is compared as it stands, without trimming, against the
                ' trimmed text here.
                If sender.text.trim = CType(BackLink.Owner, AddUsr).LoginText.Text Then
                    sender.forecolor = Core.Bad_Data_Color
                    Exit Sub
                End If
                ' A listed login counts as a clash only when the text differs from the Tag, the
                ' starting value.
                If BackLink.AddintionalLogins.IndexOf(sender.text.trim) >= 0 And sender.text <> sender.tag Then
                    sender.forecolor = Core.Bad_Data_Color
                    Exit Sub
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Friend Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim ip As String
        ' Asks the generator for successive addresses, advancing IPIndex each pass. The loop
        ' repeats while the returned address is longer than 6 characters, the box is colored bad
        ' and IPIndex is below 99.
        Do
            ip = BackLink.BackLink.ChangeMyIP(BackLink.BackLink.IPIndex - BackLink.BackLink.Tag)
            If ip.Length <= 6 Then Exit Do
            BackLink.BackLink.IPIndex += 1
            ' Only an address that already looks acceptable triggers the confirmation (string
            ' 305). Once the box is bad, later passes replace the text without asking.
            If IpText.Text.Length > 6 And IpText.ForeColor <> Core.Bad_Data_Color Then
                If (MsgBox(Core.Strings.Item(305), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then
                    ' Setting Text runs IpText_TextChanged, which recolors the box that the loop
                    ' condition reads.
                    IpText.Text = ip
                Else : Exit Do
                End If
            Else
                IpText.Text = ip
            End If
        Loop While ip.Length > 6 AndAlso IpText.ForeColor = Core.Bad_Data_Color AndAlso BackLink.BackLink.IPIndex < 99
    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Ctrl+Enter confirms only while this form is the foreground window. Clearing
        ' GlobalEnterDown makes one press fire Button1_Click once rather than on every 10 ms tick.
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
End Class
End Namespace
