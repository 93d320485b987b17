' Dialog that edits the card-generation settings in MyParams.CardsConfig. When it becomes visible
' it loads the login length, password length and card count into text boxes, and OK validates them
' and writes them back. Each numeric box filters keys through CheckMyInt and rechecks its text
' through InputCore.CheckInt. OK treats a box as bad when its ForeColor equals Bad_Data_Color. The
' outcome is reported in Tag, and a 10 ms timer lets Ctrl+Enter act as OK through the shared
' GlobalCtrlDown and GlobalEnterDown flags.
Imports System.Windows.Forms

Namespace ZentaLia
Class CreateCards
    Friend ParentFRM As CardsFRM
    Friend components_ As System.ComponentModel.IContainer
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Friend Sub New()
        SLC.ReadTranslation(Me)
        ' Этот код необходим для дизайнера.
        InitializeComponent()
        ' Exposes the designer-created container to other code through a Friend field.
        components_ = components
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The result is reported through Tag rather than DialogResult, and it is set before Close
        ' so it is in place when the form closes.
        Tag = DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next

        ' The boxes are checked in the order CardsN, ParN, LoginLen, PassLen. The first one whose
        ' ForeColor equals Bad_Data_Color gets the warning and the focus, and nothing is saved.
        ' ToArgb is compared because Color equality also compares names, so a named and an unnamed
        ' color with the same value would differ.
        Dim c As Color = CardsN.ForeColor
        If c.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(140), MsgBoxStyle.Exclamation)
            CardsN.Select()
            Return
        End If
        c = ParN.ForeColor
        If c.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(140), MsgBoxStyle.Exclamation)
            ParN.Select()
            Return
        End If
        c = LoginLen.ForeColor
        If c.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(140), MsgBoxStyle.Exclamation)
            LoginLen.Select()
            Return
        End If
        c = PassLen.ForeColor
        If c.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(140), MsgBoxStyle.Exclamation)
            PassLen.Select()
            Return
        End If

        ' Under On Error Resume Next, a CInt that throws skips only its own assignment. That
        ' setting keeps its previous value, and the dialog still closes with OK.
        MyParams.CardsConfig.CardLoginLenghts = CInt(LoginLen.Text)
        MyParams.CardsConfig.CardPasswordLenghts = CInt(PassLen.Text)
        MyParams.CardsConfig.CardsNum = CInt(CardsN.Text)

        Tag = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub CreateCards_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown
        ' Handles both Activated and Shown, so the form is disabled whenever Locked is set at that
        ' moment, and the Ctrl+Enter timer is restarted.
        Enabled = Not Locked
        Timer1.Enabled = True
        On Error Resume Next
        ' Defaults to the first entry; On Error Resume Next covers an empty combo, where setting
        ' index 0 throws.
        If CashNameCombo.SelectedIndex = -1 Then CashNameCombo.SelectedIndex = 0
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        ConfigForm.TabControl1.SelectedIndex = 3
        ConfigForm.ShowDialog()
    End Sub
    Private Sub CardsN_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CardsN.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub CardsN_TextChanged(sender As Object, e As System.EventArgs) Handles CardsN.TextChanged
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub ParN_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ParN.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub ParN_TextChanged(sender As Object, e As System.EventArgs) Handles ParN.TextChanged
        InputCore.CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub LoginLen_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LoginLen.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub LoginLen_TextChanged(sender As Object, e As System.EventArgs) Handles LoginLen.TextChanged
        InputCore.CheckInt(sender, True, -32000, 1)
    End Sub
    Private Sub PassLen_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles PassLen.KeyDown
    End Sub
    Private Sub PassLen_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PassLen.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub PassLen_TextChanged(sender As Object, e As System.EventArgs) Handles PassLen.TextChanged
        InputCore.CheckInt(sender, True, -32000, 1)
    End Sub

    Private Sub CreateCards_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' These boxes are loaded from the saved config each time the dialog is shown.
        If Not Visible Then Return
        Try
            LoginLen.Text = MyParams.CardsConfig.CardLoginLenghts
            PassLen.Text = MyParams.CardsConfig.CardPasswordLenghts
            CardsN.Text = MyParams.CardsConfig.CardsNum
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try

    End Sub

    Private Sub CreateCards_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10

        ' Clears any Enter press recorded before the dialog opened, so the first timer tick does
        ' not trigger OK.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub CreateCards_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Sub CreateCards_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        On Error Resume Next


        ' Index 0 of both lists is the Strings(372) entry, placed before the real items. Archived
        ' tariffs are skipped, so a tariff's list position need not match its place in
        ' MyParams.Tarifs. For example, if the first tariff is archived, the second one appears at
        ' position 1.
        ToTarif.Items.Clear()
        ToTarif.Items.Add(Strings(372))
        Dim it As Settings.TarifInfo
        For Each it In MyParams.Tarifs
            If Not it.Archive Then ToTarif.Items.Add(it.Name)
        Next

        ToTarif.SelectedIndex = 0
        Dim g As Settings.GroupInfo

        ToGroup.Items.Clear()
        ToGroup.Items.Add(Strings(372))
        For Each g In MyParams.Groups
            ToGroup.Items.Add(g.Name)
        Next
        ToGroup.SelectedIndex = 0

        FillCardSeries(Series, ParentFRM.Ret, 2)
    End Sub

    Private Sub CashNameCombo_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles CashNameCombo.SelectedIndexChanged
        ' Choosing the entry at index 2 disables ParN; any other choice enables it.
        ParN.Enabled = CashNameCombo.SelectedIndex <> 2
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' Leaves early once the form is disposed, before Handle is read.
        If Me.IsDisposed Then
            Exit Sub
        End If
        ' Ctrl+Enter counts only while this window has the foreground. GlobalEnterDown is cleared
        ' before Button1_Click is called, so one press triggers OK once rather than on every 10 ms
        ' tick while the flags stay set.
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)

            End If
        End If
    End Sub

    Private Sub TextBox1_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MaxCardNum.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles MaxCardNum.TextChanged
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

End Class

End Namespace
