' Edits the settings applied to users created from cards: where their IP comes from, a dial-in
' text, and a default tariff and group. Layout copies the values from MyParams into the controls
' once per showing, and Button1 writes them back before closing. Two buttons open MyGroupForm
' modally on its tariff or group tab, then refill the matching list and keep the current
' selection. FormClosed clears the layout flag so the next showing reloads from MyParams.
Namespace ZentaLia
Public Class CardUsersConfig
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' FromPool is stored as 0 and the other choice as 1, which Layout maps back when the form
        ' is next shown.
        If FromPool.Checked = True Then
            MyParams.CardClientsIP = 0
        Else
            MyParams.CardClientsIP = 1
        End If
        MyParams.CardClientsPPP = DialIn_.Text
        Dim T As Settings.TarifInfo
        Dim G As Settings.GroupInfo
        ' Selected names are turned back into objects; when no object is returned, GUID 0 is
        ' stored for that default.
        T = FindTarifIndex(TarifsBOX.Text, False, Nothing)
        G = FindGroupIndex(GroupsBOX.Text)
        If Not IsNothing(T) Then
            MyParams.TarifForUsersCreatedWithCard = T.GUID
        Else
            MyParams.TarifForUsersCreatedWithCard = 0
        End If
        If Not IsNothing(G) Then
            MyParams.GroupForUsersCreatedWithCard = G.GUID
        Else
            MyParams.GroupForUsersCreatedWithCard = 0
        End If
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CardUsersConfig_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Re-checked on each activation, so the whole form is disabled whenever Locked is set.
        Me.Enabled = Not Locked
    End Sub

    Private LayoutDone As Boolean = False

    ''' <summary>
    ''' Layout can run more than once, so only the first pass after the form is shown reloads the
    ''' controls from MyParams. The lists
    ''' are filled before a name is selected in them.
    ''' </summary>
    Private Sub CardUsersConfig_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        Try
            If LayoutDone Then Exit Sub
            LayoutDone = True

            If MyParams.CardClientsIP = 0 Then
                FromPool.Checked = True
            Else
                FromClient.Checked = True
            End If
            DialIn_.Text = MyParams.CardClientsPPP
            FillTarifs(TarifsBOX)
            FillGroups(GroupsBOX)
            Dim T As Settings.TarifInfo
            Dim G As Settings.GroupInfo
            T = FindTarifIndexFromGUID(MyParams.TarifForUsersCreatedWithCard)
            G = FindGroupIndexFromGUID(MyParams.GroupForUsersCreatedWithCard)
            If Not IsNothing(T) Then
                TarifsBOX.Text = T.Name
            End If
            If Not IsNothing(G) Then
                GroupsBOX.Text = G.Name
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub CardUsersConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub CardUsersConfig_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Without this reset, a later showing of the same form instance would keep stale control
        ' values.
        LayoutDone = False
    End Sub

    Private Sub GroupsManagerStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupsManagerStart.Click
        Try
            ' The name and count are saved before the dialog because the list is refilled
            ' afterwards. If the list was empty and nothing was chosen, a newly added tariff is
            ' selected: from 0 tariffs and a blank box, adding two selects the first.
            Dim OldText As String = TarifsBOX.Text
            Dim J As Integer = MyParams.Tarifs.Count
            ' Opens the second tab and hands it the current tariff name.
            MyGroupForm.TabControl1.SelectTab(1)
            MyGroupForm.SelectAfeterShow = TarifsBOX.Text
            MyGroupForm.ShowDialog()
            FillTarifs(TarifsBOX)
            TarifsBOX.Text = OldText
            If J = 0 And OldText.Length = 0 And MyParams.Tarifs.Count > 0 Then
                TarifsBOX.Text = MyParams.Tarifs.Item(0).Name
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        Try
            Dim OldText As String = GroupsBOX.Text
            Dim J As Integer = MyParams.Groups.Count
            ' Same flow as the tariff button, but on the first tab with the group list and
            ' SelectAfeterShow2.
            MyGroupForm.TabControl1.SelectTab(0)
            MyGroupForm.SelectAfeterShow2 = GroupsBOX.Text
            MyGroupForm.ShowDialog()
            FillGroups(GroupsBOX)
            GroupsBOX.Text = OldText
            If J = 0 And OldText.Length = 0 And MyParams.Groups.Count > 0 Then
                GroupsBOX.Text = MyParams.Groups.Item(0).Name
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
End Class
End Namespace
