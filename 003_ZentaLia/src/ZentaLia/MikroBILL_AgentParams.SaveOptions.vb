Namespace ZentaLia
Partial Class MikroBILL_AgentParams

    ''' <summary>
    ''' OK: the agent options go back into the settings they were shown from, and the window
    ''' closes.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        MyParams.AgentNoChangeIP = AgentNoChangeIP.Checked
        MyParams.UseAgent = AgentCheck.Checked
        MyParams.BlockWithoutAgent = BlockWithoutAgent.Checked
        MyParams.AgentDateBallance = ShowBallanceDays.Checked
        MyParams.BlockedAgentCanConnectPPP = BlockedAgentCanConnectPPP.Checked
        MyParams.AgentWithoutCrendentials = AgentWithoutCrendentials.Checked
        MyParams.AgentCreatePPP = AgentCreatePPP.Checked
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
End Namespace
