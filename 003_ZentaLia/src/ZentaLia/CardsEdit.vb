' Backs a card editing dialog owned by a CardsFRM. It fills the tariff and group lists, marks a
' login and password pair in red when the parent form finds that pair on another card, and sets
' the dialog result on close. Confirmation comes either from Button1 or from a 10 ms timer, which
' calls the same handler when the dialog is the foreground window and the global Ctrl and Enter
' flags are both set. Button3 and Button4 hide their panels and raise ChangeMany1 and ChangeMany2,
' and no code in this class clears those flags.
Namespace ZentaLia
Friend Class CardsEdit

    Friend ParentFRM As CardsFRM
    Friend components_ As System.ComponentModel.IContainer
    Friend ChangeMany1 As Boolean
    Friend ChangeMany2 As Boolean

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        ' The ARGB values are compared so that only the colour value counts. A login marked with
        ' the bad colour shows the warning and closes the dialog with Cancel instead of OK.
        If LoginText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(371), MsgBoxStyle.Exclamation)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Par_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Par.KeyDown
    End Sub

    Private Sub Par_TextChanged(sender As Object, e As System.EventArgs) Handles Par.TextChanged
        ' The text is passed to CheckInt with bounds of -32000 and 32000.
        CheckInt(sender, False, -32000, 32000)
    End Sub

    Friend Sub New()
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        ' Keeps a reference to the designer's component container after InitializeComponent has
        ' created it.
        components_ = components
    End Sub

    Friend Sub PrintTarifs()
        On Error Resume Next
        ToTariff.Items.Clear()
        ' The blank first entry lets index 0 stand for no tariff. Archived tariffs are skipped, so
        ' combo positions shift away from MyParams.Tarifs indices after each archived one.
        ToTariff.Items.Add("")

        For Each tmpTarif In MyParams.Tarifs
            If tmpTarif.Archive Then Continue For
            ToTariff.Items.Add(tmpTarif.Name)
        Next
        ToTariff.SelectedIndex = 0

        ToGroup.Items.Clear()
        ' Same blank first entry as the tariff list, but every group is listed.
        ToGroup.Items.Add("")
        For Each tmpGroup In MyParams.Groups
            ToGroup.Items.Add(tmpGroup.Name)
        Next
        ToGroup.SelectedIndex = 0
    End Sub

    Private Sub LoginText_TextChanged(sender As Object, e As System.EventArgs) Handles LoginText.TextChanged
        ' Tag goes to the search as its third argument. With no Tag set, the colours are left
        ' unchanged.
        If IsNothing(Me.Tag) Then Exit Sub
        ' A result above -1 means another card already has this login and password. Login and
        ' password edits rerun this check.
        If ParentFRM.FindCardWithCrendential(LoginText.Text, PassText.Text, Me.Tag) > -1 Then
            LoginText.ForeColor = Bad_Data_Color
            PassText.ForeColor = Bad_Data_Color
        Else
            LoginText.ForeColor = Good_Data_Color
            PassText.ForeColor = Good_Data_Color
        End If
    End Sub

    Private Sub PassText_TextChanged(sender As Object, e As System.EventArgs) Handles PassText.TextChanged
        ' Login and password share one check, so editing either field recolours both.
        LoginText_TextChanged(sender, e)

    End Sub

    Private Sub CashNameCombo_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CashNameCombo.SelectedIndexChanged
        ' Only the third cash entry, index 2, disables Par.
        Par.Enabled = CashNameCombo.SelectedIndex <> 2
    End Sub

    Private Sub Button3_Click(sender As Object, e As System.EventArgs) Handles Button3.Click
        Many.Visible = False
        ChangeMany1 = True
    End Sub

    Private Sub CardsEdit_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub

    Private Sub CardsEdit_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        Timer1.Enabled = True
        ' Clears an Enter press left over from before the dialog opened, so the timer does not
        ' confirm right away.
        GlobalEnterDown = False
        Me.Enabled = True
    End Sub

    Private Sub CardsEdit_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' The timer polls only while the dialog is shown.
        Timer1.Enabled = Me.Visible
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Keys pressed while another window has focus are ignored.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is reset before confirming, so one Ctrl+Enter press confirms only once.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub CardsEdit_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
    End Sub

    Private Sub Button4_Click(sender As Object, e As System.EventArgs) Handles Button4.Click
        Many2.Visible = False
        ChangeMany2 = True
    End Sub

    Private Sub Series_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles Series.DrawItem

    End Sub
End Class
End Namespace
