' Lets the user edit the time-based cost intervals of one tariff, chosen by GIND in
' Core.MyParams.Tarifs, through the TimeList_ list view. Shown fills the list from the tariff's
' TimeBilling2 data, the toolbar and menu items add, edit or delete intervals, and OK rebuilds
' TimeBilling2 from the list before closing. A 10 ms timer polls the shared Core key flags so that
' Ctrl+Enter acts like OK while this form is in the foreground.
Namespace ZentaLia
Friend Class TimeTrafficCost
    ''' <summary>
    ''' Index of the tariff being edited. The caller must set it to a valid index in
    ''' Core.MyParams.Tarifs before the form is shown, because both Shown and OK index with it.
    ''' </summary>
    Public GIND As Integer = -1
    Private Sub UseVariableCost_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseVariableCost.CheckedChanged
        ' The toolbar follows the group box, so intervals can only be edited while variable cost
        ' is switched on.
        GroupBox1.Enabled = UseVariableCost.Checked
        ToolStrip1.Enabled = GroupBox1.Enabled
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        On Error Resume Next
        ' The list is read back as a whole through BillingCore.GetTimeBilling, so the tariff's
        ' previous TimeBilling2 is replaced rather than merged.
        Core.MyParams.Tarifs(GIND).TimeBilling2 = BillingCore.GetTimeBilling(TimeList_, True, Nothing, Nothing)
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub TimeTrafficCost_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The whole form stays disabled while Core.Locked is set, and this is checked again each
        ' time the form regains focus.
        Enabled = Not Core.Locked
        Timer1.Enabled = True
    End Sub

    Private Sub TimeTrafficCost_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub TimeTrafficCost_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Sub TimeTrafficCost_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing the flag means an Enter press recorded before the form opened cannot fire the
        ' Ctrl+Enter shortcut on the first timer tick.
        Core.GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub TimeTrafficCost_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        Core.EnableDoubleBuffer(TimeList_)
        BillingCore.FillTimeBilling(Core.MyParams.Tarifs(GIND).TimeBilling2.TimeBillingData, TimeList_)
    End Sub

    Private Sub TimeList_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs)
        On Error Resume Next
        If Not IsNothing(e.Label) Then
            ' A label is accepted only as two numbers separated by "/". For example, "10/2/3"
            ' splits into three parts and the edit is cancelled, while "10/x" is cancelled by the
            ' numeric check.
            Dim val As String = e.Label.Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)
            Dim sp() As String = Split(val, "/")
            If sp.Length <> 2 Then
                e.CancelEdit = True
                MsgBox(Core.Strings(506), MsgBoxStyle.Information)
                Exit Sub
            End If
            If Not IsNumeric(sp(0)) Or Not IsNumeric(sp(1)) Then
                e.CancelEdit = True
                MsgBox(Core.Strings(316), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If
    End Sub

    Private Sub ДобавитьИнтервалToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ДобавитьИнтервалToolStripMenuItem.Click
        FillSaveCore.AddTimeSpan(TimeList_, True)
    End Sub

    Private Sub УдалитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИнтервалToolStripMenuItem.Click
        ' The loop runs backwards because each Remove shrinks SelectedItems. Going forwards would
        ' shift the later entries down and skip every other one.
        For j As Integer = TimeList_.SelectedItems.Count - 1 To 0 Step -1
            TimeList_.SelectedItems(j).Remove()
        Next
    End Sub

    Private Sub ОграниченияСкоростиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОграниченияСкоростиToolStripMenuItem.Click
        FillSaveCore.EditTimeSpan(TimeList_, True)
    End Sub

    Private Sub TimeList__KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TimeList_.KeyDown
        If e.KeyCode = Keys.Enter Then
            ОграниченияСкоростиToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub TimeList__MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeList_.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ОграниченияСкоростиToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ДобавитьИнтервалToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        УдалитьИнтервалToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        ОграниченияСкоростиToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub UseVariableCost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseVariableCost.Click
        ' The checkbox has already changed state by the time Click runs, so this opens the
        ' add-interval dialog only when variable cost has just been switched on and the list is
        ' still empty.
        If GroupBox1.Enabled And TimeList_.Items.Count = 0 Then
            ДобавитьИнтервалToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub TimeList__SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeList_.SelectedIndexChanged
        On Error Resume Next
        ' Edit and delete need a target, so all four of their controls are enabled only while at
        ' least one row is selected.
        ToolStripButton2.Enabled = TimeList_.SelectedItems.Count > 0
        ToolStripButton3.Enabled = ToolStripButton2.Enabled
        УдалитьИнтервалToolStripMenuItem.Enabled = ToolStripButton2.Enabled
        ОграниченияСкоростиToolStripMenuItem.Enabled = ToolStripButton2.Enabled
    End Sub

    Sub New()
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer = New System.Windows.Forms.Timer

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If IsDisposed Then Exit Sub
        If Core.GetForegroundWindow = Handle Then
            ' The Enter flag is cleared before OK is called, so one key press saves at most once
            ' even though the timer ticks every 10 ms.
            If Core.GlobalCtrlDown And Core.GlobalEnterDown Then
                Core.GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub
End Class
End Namespace
