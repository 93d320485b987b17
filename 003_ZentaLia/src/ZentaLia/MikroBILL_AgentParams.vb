' Edits the agent-related settings held in MyParams through a set of check boxes. When the form is
' shown, each box is loaded from MyParams, and the two dependency handlers are then run so that
' the enabled states match the loaded values. Button3 opens an AgentConfig dialog modally. While
' this form is in the foreground, Timer1_Tick turns a global Ctrl+Enter press into a Button1
' click.
Namespace ZentaLia
Partial Class MikroBILL_AgentParams
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub MikroBILL_AgentParams_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' This runs on every activation, so the form is disabled whenever Locked is true at that
        ' moment.
        Me.Enabled = Not Locked
    End Sub

    Private Sub MikroBILL_AgentParams_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub MikroBILL_AgentParams_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        AgentNoChangeIP.Checked = MyParams.AgentNoChangeIP
        AgentCheck.Checked = MyParams.UseAgent
        BlockWithoutAgent.Checked = MyParams.BlockWithoutAgent
        ShowBallanceDays.Checked = MyParams.AgentDateBallance
        BlockedAgentCanConnectPPP.Checked = MyParams.BlockedAgentCanConnectPPP
        AgentWithoutCrendentials.Checked = MyParams.AgentWithoutCrendentials
        AgentCreatePPP.Checked = MyParams.AgentCreatePPP
        ' Setting Checked raises CheckedChanged only when the value actually changes, so these
        ' handlers are called directly to cover loaded values that equal the defaults.
        AgentCheck_CheckedChanged(AgentCheck, System.EventArgs.Empty)
        AgentCreatePPP_CheckedChanged(AgentCreatePPP, System.EventArgs.Empty)
    End Sub

    Private Sub AgentCheck_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles AgentCheck.CheckedChanged
        BlockWithoutAgent.Enabled = AgentCheck.Checked
        ' Clearing this box as well keeps it from staying set while it is disabled.
        If AgentCheck.Checked = False Then BlockWithoutAgent.Checked = False
        AgentGroup.Enabled = AgentCheck.Checked
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Using AC As New AgentConfig
            AC.ShowDialog()
        End Using
    End Sub

    Sub New()


        ' This call is required by the designer.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Button1.Click, AddressOf Button1_Click
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs)
        On Error Resume Next
        If IsDisposed Then Exit Sub
        If GetForegroundWindow = Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is reset before the click, so one Enter press triggers Button1 only
                ' once.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub AgentWithoutCrendentials_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles AgentWithoutCrendentials.CheckedChanged

    End Sub

    Private Sub AgentWithoutCrendentials_Click(sender As System.Object, e As System.EventArgs) Handles AgentWithoutCrendentials.Click
        If AgentWithoutCrendentials.Checked Then
            MsgBox(ToolTip1.GetToolTip(AgentWithoutCrendentials), MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub AgentCreatePPP_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles AgentCreatePPP.CheckedChanged
        ' Only the enabled state changes here, and the box keeps its checked value.
        BlockedAgentCanConnectPPP.Enabled = AgentCreatePPP.Checked
    End Sub
End Class
End Namespace
