' Handles a terminal command that locks or unlocks a user's billing account, found by short GUID,
' but only for cashiers with Administration permission. Failures are answered with WAITER_BAD only
' on API_Engine connections, echoing the command's element 1.
Imports System.Threading
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_SET_BLOCKED_STATE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                ' VB converts the text implicitly, accepting "True", "False" or numeric text (zero
                ' is False); other text throws InvalidCastException, which the Catch reports.
                Dim NewState As Boolean = MyCommand(2)
                Dim User_tmp As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(3))
                If Not IsNothing(User_tmp) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        User_tmp.Billing.Locked = NewState
                        ' The changed lock state is passed on to UpdateUserInWEB.
                        UpdateUserInWEB(User_tmp)
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                Else
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' The error reply carries the exception message and stack trace, joined by a newline.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
