' Dialog for editing one Settings.DenyListInfo entry: a name, AtAddr and ToAddr choices, a
' protocol, port lists, an action, and a checklist of connection entries to link. Fields are
' checked as they change and recoloured with Good_Data_Color or Bad_Data_Color, and the OK handler
' and FormClosing read those colours later instead of checking the text again. FillTiks builds the
' checklist from MyParams.ConnectParams and pre-checks entries already linked to ParentDeny. A 10
' ms timer lets the shared GlobalCtrlDown and GlobalEnterDown flags run the OK path while this
' form is in the foreground. The timer is started on load and activation, stopped on close and
' disposed with the form.
Namespace ZentaLia
Friend Class DenyFRM
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Entry being edited; when it is Nothing, FillTiks leaves every row unchecked.
    ''' </summary>
    Friend ParentDeny As Settings.DenyListInfo
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Both address lists at index 0 are refused; both focus blocks then run, and AtAddr,
        ' focused last, keeps the focus.
        If AtAddr.SelectedIndex = 0 And ToAddr.SelectedIndex = 0 Then
            MsgBox(Core.Strings(1063), MsgBoxStyle.Exclamation)
            If ToAddr.SelectedIndex = 0 Then
                ToAddr.Focus() : ToAddr.Select()
            End If
            If AtAddr.SelectedIndex = 0 Then
                AtAddr.Focus() : AtAddr.Select()
            End If
            Return
        End If
        ' A name shown in Bad_Data_Color, set by NameText_TextChanged when FindDenyIndex finds it,
        ' blocks OK and selects the text for retyping.
        If NameText.ForeColor = Bad_Data_Color Then MsgBox(Core.Strings(1065), MsgBoxStyle.Exclamation) : NameText.SelectAll() : NameText.Focus() : Return
        ' DialogResult is set before Close so FormClosing sees OK and runs the port check, which
        ' can still cancel the close.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnOff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnOff.CheckedChanged
        MainBox.Enabled = OnOff.Checked
    End Sub

    Private Sub AtPort_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AtPort.KeyPress
        ' Allowed characters are digits, comma and hyphen, so text such as 80,443-450 can be
        ' typed.
        Dim csb As String() = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", ",", "-"}
        CheckMyEtalon(sender, csb, e)
    End Sub

    Private Sub AtPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AtPort.TextChanged
        Dim csb As String() = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", ",", "-"}
        ' The colour is the validation result that FormClosing reads later.
        AtPort.ForeColor = If(
            CheckEtalon2(AtPort.Text, csb), Good_Data_Color, Bad_Data_Color
        )
    End Sub

    Private Sub ToPort_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ToPort.KeyPress
        Dim csb As String() = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", ",", "-"}
        CheckMyEtalon(sender, csb, e)
    End Sub

    Private Sub ToPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToPort.TextChanged
        Dim csb As String() = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", ",", "-"}
        ToPort.ForeColor = If(
            CheckEtalon2(ToPort.Text, csb), Good_Data_Color, Bad_Data_Color
        )
    End Sub

    Private Sub ProtoBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProtoBox.SelectedIndexChanged
        ' Port boxes are enabled only for TCP or UDP, compared case-insensitively through ToUpper.
        If ProtoBox.Text.ToUpper() = "TCP" Or ProtoBox.Text.ToUpper() = "UDP" Then
            AtPort.Enabled = True : ToPort.Enabled = True
        Else
            AtPort.Enabled = False : ToPort.Enabled = False
        End If
    End Sub

    Private Sub DenyFRM_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The whole form stays disabled while the shared Locked flag is set, and the shortcut
        ' timer is restarted if it was stopped.
        Me.Enabled = Not Locked
        If Not Timer1.Enabled Then Timer1.Enabled = True
    End Sub

    Private Sub DenyFRM_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs only for an OK close with the port boxes enabled, and cancels only when both ToPort
        ' and AtPort show Bad_Data_Color; if just one is bad, the close goes ahead.
        If ToPort.Enabled = True And Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim mc = ToPort.ForeColor
            Dim bds = Bad_Data_Color
            If mc.ToArgb = bds.ToArgb And AtPort.ForeColor.ToArgb = bds.ToArgb Then
                MsgBox(Core.Strings(313), MsgBoxStyle.Exclamation)
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub DenyFRM_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(TiksList)
        FillTiks()
        ' Defaults to the first protocol; this raises SelectedIndexChanged, which sets the port
        ' boxes' enabled state.
        If ProtoBox.SelectedIndex = -1 Then ProtoBox.SelectedIndex = 0
    End Sub

    Private Sub ActionBox_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ActionBox.DrawItem
        On Error Resume Next
        Dim txt As System.Drawing.Brush = Brushes.Black
        e.DrawBackground()
        ' Owner-drawn item text is always black over the standard background.
        e.Graphics.DrawString(ActionBox.Items(e.Index).ToString, e.Font, txt, e.Bounds, StringFormat.GenericDefault)
        e.DrawFocusRectangle()
    End Sub

    Private Sub ActionBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionBox.SelectedIndexChanged
        ' Index 0 gets a salmon background, and any other choice gets green.
        ActionBox.BackColor = If(
            ActionBox.SelectedIndex = 0, Color.LightSalmon, Color.LightGreen
        )
    End Sub

    Private Sub DenyFRM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' GlobalEnterDown is cleared so an Enter press made before the form opened cannot confirm
        ' it at once.
        Timer1.Interval = 10 : GlobalEnterDown = False : Timer1.Enabled = True
    End Sub

    Private Sub DenyFRM_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Sub DenyFRM_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Friend Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Friend Sub FillTiks()
        TiksList.BeginUpdate() : TiksList.Items.Clear()
        ' One row per connection entry: IP as the text, Port as a subitem, and GUID in Tag, which
        ' links the row to its entry.
        For q = 0 To MyParams.ConnectParams.Count - 1
            Dim TmpSI As ListViewItem = New ListViewItem(MyParams.ConnectParams(q).IP)
            Dim TmpSubItemPort As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem(TmpSI, MyParams.ConnectParams(q).Port)
            If Not IsNothing(ParentDeny) Then
                ' Checked when ParentDeny.LinkedToTik already holds this entry's GUID.
                TmpSI.Checked = (ParentDeny.LinkedToTik.IndexOf(MyParams.ConnectParams(q).GUID) > -1)
            End If
            TmpSI.Tag = MyParams.ConnectParams(q).GUID
            TmpSI.SubItems.Add(TmpSubItemPort)
            TmpSI.ImageIndex = 0
            TiksList.Items.Add(TmpSI)
        Next
        TiksList.EndUpdate()
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Acts only while this form is the foreground window; GlobalEnterDown is cleared before
        ' OKButton_Click, so one press confirms once.
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown = True And GlobalEnterDown = True Then
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub NameText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameText.TextChanged
        ' Text equal to NameText.Tag is always accepted; other text is marked bad when
        ' FindDenyIndex returns an index above -1.
        If NameText.Text <> NameText.Tag Then
            NameText.ForeColor = If(
                FindDenyIndex(NameText.Text) > -1, Bad_Data_Color, Good_Data_Color
            )
        Else
            NameText.ForeColor = Good_Data_Color
        End If

    End Sub

    Private Sub ВыбратьВсеТарифыToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВыбратьВсеТарифыToolStripMenuItem.Click
        ' BeginUpdate and EndUpdate wrap the loop so the list redraws once, not once per item.
        TiksList.BeginUpdate()
        For i = TiksList.Items.Count - 1 To 0 Step -1
            TiksList.Items(i).Checked = True
        Next
        TiksList.EndUpdate()
    End Sub

    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        ' Same pattern as above, clearing every check mark.
        TiksList.BeginUpdate()
        For i = TiksList.Items.Count - 1 To 0 Step -1
            TiksList.Items(i).Checked = False
        Next
        TiksList.EndUpdate()
    End Sub

End Class
End Namespace
