' Handles a waiter command that lifts the no-money block on one service for a list of users. Index
' 1 of the command holds the service GUID and index 2 onward hold user short GUIDs. Each id is
' resolved through the Find helpers, and BlockedWithNoMoney is cleared on each user's handler for
' that service.
Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "Waiter Command"

    Friend Sub Service_RESET_SERVICE_PREPAY(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            ' A command with only its name does nothing and sends no reply.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' API_Engine connections pass the permission check but change nothing.
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then

                            ' CLng throws on a non-numeric id, which sends control to the Catch
                            ' block.
                            Dim TMPService As CustomServiceInfo = FindServiceIndexFromGUID(CLng(MyCommand(1)))

                            If Not IsNothing(TMPService) Then
                                ' Users that are not found, or that lack this service, are skipped
                                ' silently.
                                For iii As Integer = 2 To MyCommand.Length - 1
                                    Dim TMPUser As User
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii)), 0, Nothing, -1)
                                    If Not IsNothing(TMPUser) Then
                                        Dim TMPSRVC As CurServiceInfo = FindServiceHandlerFromGUID(TMPUser, TMPService.GUID)
                                        If Not IsNothing(TMPSRVC) Then
                                            TMPSRVC.BlockedWithNoMoney = False
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Else
                        ' Only API_Engine terminals are told when the permission is missing.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub



#End Region


End Module
End Namespace
