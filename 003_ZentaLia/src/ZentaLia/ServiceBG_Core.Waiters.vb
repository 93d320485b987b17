Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "Waiter jobs of Service_ handlers"
    ''' <summary>
    ''' RUN_SCRIPT with a request tag (COMMAND, TAG, SCRIPT_GUID): runs the script on this
    ''' thread, as Service_RUN_SCRIPT does for the two-field form. Service_RUN_SCRIPT has checked
    ''' the permission and answered the tag.
    ''' </summary>
    Friend Sub Waiter_RUN_SCRIPT(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length < 3 Then Exit Sub
            Dim CIND As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            Dim ScriptInd As Integer = FindIndexCore.FindScriptFromGUID(MyCommand(2))
            If ScriptInd < 0 Then Exit Sub
            Dim Script = MyParams.ScriptsList(ScriptInd)
            If Not IsNothing(CIND) Then WriteActionLog(InitiatorAction.ScriptExecuted, InitiatorType.Cashier, CIND.GUID, Script.GUID, 0, Script.Name, "", "")
            Dim SE As New ScriptEngine(Script.Text.Replace(ControlChars.Lf, ";"), Script.GUID, Nothing, ConnectedTerminal)
            SE.GO_Sub()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' REFRESH_TOPONYMS: reads the toponyms again. Service_REFRESH_TOPONYMS has set
    ''' NeedToResend_Toponyms, so the terminals are told to reload them.
    ''' </summary>
    Friend Sub Waiter_REFRESH_TOPONYMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            ReadToponyms(Nothing, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' RECHECK_ACTIVATION: the licence recheck of ReCheckLicense, then the activation state to the
    ''' terminal and WAITER with the tag.
    ''' </summary>
    Friend Sub Waiter_RECHECK_ACTIVATION(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim R As New ReCheckLicense
            R.Go()
            Dim SBG As ServiceBG = If(WBG.Parent, SVCc)
            If Not IsNothing(SBG) Then SBG.SendActivationInfo(ConnectedTerminal)
            If MyCommand.Length > 1 Then WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If MyCommand.Length > 1 Then WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False)
        End Try
    End Sub
#End Region

End Module
End Namespace
