' A modal options dialog where OK and Cancel set DialogResult and close it, and checkbox handlers
' enable dependent options or warn with text from Strings. The caller must set BackLink to an
' AddTik form before UseSimpleQueues can be clicked, because that handler reads a checkbox on it.
' Timer1_Tick lets Ctrl+Enter act as OK while this window has the foreground.
Namespace ZentaLia
Friend Class MikroBILL_Controlled
    ''' <summary>
    ''' UseSimpleQueues_Click casts this with DirectCast to AddTik, so any other object throws
    ''' InvalidCastException and Nothing throws NullReferenceException on that click.
    ''' </summary>
    Friend BackLink As Object
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MikroBILL_Controlled_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' This is re-evaluated on each activation, so the form's enabled state follows Locked
        ' whenever it regains focus.
        Me.Enabled = Not Locked
    End Sub

    Private Sub MikroBILL_Controlled_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This runs on every close, whether through OK or Cancel, so AlwaysDynamicAdrLists reads
        ' False afterwards.
        Me.AlwaysDynamicAdrLists.Checked = False
    End Sub

    Private Sub MikroBILL_Controlled_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    End Sub

    Private Sub UseSimpleQueues_CheckedChanged(sender As Object, e As EventArgs) Handles UseSimpleQueues.CheckedChanged
        OtherQueues.Enabled = UseSimpleQueues.Checked
        SimpleQueueOnline.Enabled = UseSimpleQueues.Checked

    End Sub

    Private Sub MikroBILL_Controlled_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If the icon resource fails to load, the error is swallowed and the form keeps its
        ' default icon.
        Try
            Me.Icon = My.Resources.NewICON
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OthreNAT_CheckedChanged(sender As Object, e As EventArgs) Handles OthreNAT.CheckedChanged

    End Sub

    Private Sub OthreNAT_Click(sender As Object, e As EventArgs) Handles OthreNAT.Click

    End Sub

    Private Sub OtherQueues_CheckedChanged(sender As Object, e As EventArgs) Handles OtherQueues.CheckedChanged

    End Sub

    Private Sub OtherQueues_Click(sender As Object, e As EventArgs) Handles OtherQueues.Click
        If OtherQueues.Checked Then MsgBox(Strings(563), MsgBoxStyle.Exclamation)
    End Sub

    Private Sub UseSimpleQueues_Click(sender As Object, e As EventArgs) Handles UseSimpleQueues.Click
        ' Click fires after Checked has toggled, so this warns when simple queues were just turned
        ' off while TrafficAndSpeedOption2 on the AddTik form is also off.
        If UseSimpleQueues.Checked = False AndAlso DirectCast(BackLink, AddTik).TrafficAndSpeedOption2.Checked = False Then
            MsgBox(Strings(564), MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub SimpleQueueOnline_CheckedChanged(sender As Object, e As EventArgs) Handles SimpleQueueOnline.CheckedChanged

    End Sub

    Private Sub SimpleQueueOnline_Click(sender As Object, e As EventArgs) Handles SimpleQueueOnline.Click
        If SimpleQueueOnline.Checked Then
            MsgBox(Strings(565), MsgBoxStyle.Information)
            ' The bound is inclusive: a RefreshTime of 30000 adds the second warning, while 29999
            ' does not.
            If MyParams.RefreshTime >= 30000 Then MsgBox(Strings(566), MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub NATCheck_CheckedChanged(sender As Object, e As EventArgs) Handles NATCheck.CheckedChanged
        OthreNAT.Enabled = NATCheck.Checked
    End Sub

    Public Sub New()
        ' Translations are read before InitializeComponent runs.
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)
        Try
            If IsDisposed Then Exit Sub
            If GetForegroundWindow() = Handle AndAlso GlobalCtrlDown And GlobalEnterDown Then
                ' Clearing the flag makes one held Enter press trigger OK only once.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub Address_Lists_CreateFor_OFFClients_CheckedChanged(sender As Object, e As EventArgs) Handles Address_Lists_CreateFor_OFFClients.CheckedChanged
        ' This is on CheckedChanged, so the message also appears when code unchecks the box.
        If Address_Lists_CreateFor_OFFClients.Checked = False Then
            MsgBox(Strings(1041), vbInformation)
        End If
    End Sub

    Private Sub ProcessPPP2_CheckedChanged(sender As Object, e As EventArgs) Handles ProcessPPP2.CheckedChanged
        ProcessPPP.Enabled = ProcessPPP2.Checked
        ' Both follow ProcessPPP.Enabled, which was just copied from ProcessPPP2.Checked.
        NoWriteGetwayCheck.Enabled = ProcessPPP.Enabled
        RemoveArchivePPP.Enabled = ProcessPPP.Enabled
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles ProcessMangle.CheckedChanged
        OtherMangle.Enabled = ProcessMangle.Checked
    End Sub

    Private Sub FirewallCheck_CheckedChanged(sender As Object, e As EventArgs) Handles FirewallCheck.CheckedChanged
        OtherFirewall.Enabled = FirewallCheck.Checked
    End Sub

End Class
End Namespace
