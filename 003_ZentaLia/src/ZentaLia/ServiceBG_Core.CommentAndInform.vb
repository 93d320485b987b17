' Handlers for cashier commands that edit client records: the four comment fields, the two inform
' fields, static and dynamic MAC resets and personal speed. Four other commands (first free IP,
' address parameters, block tariff removal and personal payments) are handed to a Waiter_BG worker
' on its own thread. Each handler receives the raw command as a string array, the sending
' terminal, the ServiceBG used for replies and the cashier record, which may be Nothing. Terminals
' of type API_Engine use a different argument layout and get WAITER or WAITER_BAD replies keyed by
' MyCommand(1). Other terminals may list several clients and get no reply from these handlers.
Imports System.Threading
Imports MySql.Data.MySqlClient

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Checks the command before spawning the worker: there must be a second element, a non-Nothing
    ''' cashier with EditClient or CreateClient permission, and a numeric MyCommand(1). If any check
    ''' fails, the command is dropped without a reply. The non-short-circuit Or evaluates both
    ''' permission checks, but AndAlso has already ruled out a Nothing cashier.
    ''' </summary>
    Friend Sub Service_GET_FIRST_FREE_IP(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) AndAlso (CIND.CheckPermission(CashierPermission.EditClient) Or CIND.CheckPermission(CashierPermission.CreateClient)) Then
                    If IsNumeric(MyCommand(1)) Then
                        ' The whole command array goes to Waiter_BG unchanged, and Go runs on a
                        ' new thread so the caller's loop is not blocked. A new Thread is a
                        ' foreground thread by default. This method sends nothing on success, so
                        ' any reply is up to Waiter_BG.Go.
                        Dim ThisWB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim ThisThread As New Thread(AddressOf ThisWB.Go)
                        ThisThread.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ' The same catch pattern ends every handler here. The exception is logged, and only
            ' API_Engine terminals are told: WAITER_BAD is sent with MyCommand(1) as the request
            ' key and the message plus stack trace joined by NewLineConst.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike Service_GET_FIRST_FREE_IP, this does no length, permission or numeric check before
    ''' the handoff, and CIND is not used. Everything about the command is left to Waiter_BG.
    ''' </summary>
    Friend Sub Service_SET_ADDRESS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Dim ThisWB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ThisThread As New Thread(AddressOf ThisWB.Go)
            ThisThread.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the second inform field (PersonalInfo.Inform2) and requires EditClient. The two
    ''' terminal kinds read the arguments differently. Non-API: MyCommand(1) is the new text and
    ''' MyCommand(2) onward are client short IDs. API_Engine: MyCommand(1) is the request key echoed
    ''' in the reply, MyCommand(2) the client and MyCommand(3) the text.
    ''' </summary>
    Friend Sub Service_SET_INFORM2(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                ' A Nothing cashier ends the command silently, even for API_Engine terminals.
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' The loop starts at 2 because index 1 holds the text. With a command
                            ' of {x, "note", "15", "27"}, clients 15 and 27 both get Inform2 =
                            ' "note". An ID not found is skipped without notice.
                            For i As Integer = 2 To MyCommand.Length - 1
                                ' The implicit String-to-Long conversion throws on a non-numeric
                                ' element. That sends control to the catch block with the loop cut
                                ' short, so clients earlier in the list keep their new value and
                                ' later ones are not touched.
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    ' The log entry is written before the field changes and
                                    ' records the new text but not the old one. The fifth argument
                                    ' is 1 here and 0 in Service_SET_INFORM, so it tells the two
                                    ' inform fields apart.
                                    WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.Cashier, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 1, ThisFoundedUser.Autorize.Client, MyCommand(1), "")
                                    ThisFoundedUser.PersonalInfo.Inform2 = MyCommand(1)
                                End If
                            Next
                        Else
                            ' Unlike the comment handlers, the API_Engine branch looks the client
                            ' up with FindUSRindex2 on the raw string rather than converting it to
                            ' a short ID. Only one client is handled per API command. A command
                            ' with fewer than four elements throws on MyCommand(2) or MyCommand(3)
                            ' and is answered from the catch block.
                            Dim ThisClient = FindUSRindex2(MyCommand(2), Nothing, False)
                            If Not IsNothing(ThisClient) Then
                                WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.CashierAPI, CIND.GUID, ThisClient.Autorize.ShortGUID, 1, ThisClient.Autorize.Client, MyCommand(3), "")
                                ThisClient.PersonalInfo.Inform2 = MyCommand(3)
                                ' Success is reported as WAITER with the request key and
                                ' CStr(True).
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        ' Only API_Engine terminals hear about a missing permission. The message
                        ' is resource string 1125 formatted with the cashier's login, and other
                        ' terminals get no reply.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as Service_SET_INFORM2, but it writes PersonalInfo.Inform and logs with field
    ''' index 0. Non-API terminals send the text in MyCommand(1) followed by short IDs. API_Engine
    ''' terminals send key, client and text in MyCommand(1) to MyCommand(3).
    ''' </summary>
    Friend Sub Service_SET_INFORM(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Each ID from index 2 onward is converted and looked up in turn. A
                            ' non-numeric ID aborts the rest of the list through the catch block.
                            For i As Integer = 2 To MyCommand.Length - 1
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.Cashier, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 0, ThisFoundedUser.Autorize.Client, MyCommand(1), "")
                                    ThisFoundedUser.PersonalInfo.Inform = MyCommand(1)
                                End If
                            Next
                        Else
                            ' The client is resolved with FindUSRindex2 from the raw string, as in
                            ' Service_SET_INFORM2, and not through a short ID.
                            Dim ThisClient = FindUSRindex2(MyCommand(2), Nothing, False)
                            If Not IsNothing(ThisClient) Then
                                ' The log comes first and then the assignment, so a failed
                                ' assignment still leaves a log entry.
                                WriteActionLog(InitiatorAction.ClientSetInformation, InitiatorType.CashierAPI, CIND.GUID, ThisClient.Autorize.ShortGUID, 0, ThisClient.Autorize.Client, MyCommand(3), "")
                                ThisClient.PersonalInfo.Inform = MyCommand(3)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        ' API_Engine terminals get the permission error as WAITER_BAD. The
                        ' permission used here is EditClient, not a separate inform permission.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub


    ''' <summary>
    ''' Writes PersonalInfo.Comments4 under EditClient permission. The four comment handlers differ
    ''' only in the target field and the index passed to WriteActionLog: 0 for Comments up to 3 for
    ''' Comments4. Argument layout and replies match the inform handlers.
    ''' </summary>
    Friend Sub Service_SET_COMMENT4(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Non-API batch: MyCommand(1) is the comment and every later element
                            ' is a short ID. The same text is applied to each client found.
                            For i As Integer = 2 To MyCommand.Length - 1
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    ' InitiatorAction.ClientSetComment with index 3 marks this log
                                    ' entry as belonging to the fourth comment field.
                                    WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Cashier, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 3, ThisFoundedUser.Autorize.Client, MyCommand(1), "")
                                    ThisFoundedUser.PersonalInfo.Comments4 = MyCommand(1)
                                End If
                            Next
                        Else
                            ' The API_Engine branch converts MyCommand(2) to Long and uses
                            ' FindUSRindexFromShortGUID. The inform handlers use FindUSRindex2
                            ' instead, so here the API client must be given by short ID. A
                            ' non-numeric value throws and is reported as WAITER_BAD with the
                            ' exception text.
                            Dim ThisSUBID As Long = MyCommand(2)
                            Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                            If Not IsNothing(ThisFoundedUser) Then
                                WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.CashierAPI, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 3, ThisFoundedUser.Autorize.Client, MyCommand(3), "")
                                ThisFoundedUser.PersonalInfo.Comments4 = MyCommand(3)
                                ' The reply goes out only after both the log and the field update
                                ' are done.
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as Service_SET_COMMENT4, targeting PersonalInfo.Comments3 with log index 2.
    ''' </summary>
    Friend Sub Service_SET_COMMENT3(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Each short ID after the text is resolved on its own, and unknown IDs
                            ' are skipped. With {x, "", "5"}, client 5 gets an empty Comments3, so
                            ' an empty text clears the field.
                            For i As Integer = 2 To MyCommand.Length - 1
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Cashier, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 2, ThisFoundedUser.Autorize.Client, MyCommand(1), "")
                                    ThisFoundedUser.PersonalInfo.Comments3 = MyCommand(1)
                                End If
                            Next
                        Else
                            ' A single client, given by short ID, for API_Engine terminals.
                            ' MyCommand(3) holds the text.
                            Dim ThisSUBID As Long = MyCommand(2)
                            Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                            If Not IsNothing(ThisFoundedUser) Then
                                WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.CashierAPI, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 2, ThisFoundedUser.Autorize.Client, MyCommand(3), "")
                                ThisFoundedUser.PersonalInfo.Comments3 = MyCommand(3)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as Service_SET_COMMENT4, targeting PersonalInfo.Comments2 with log index 1.
    ''' </summary>
    Friend Sub Service_SET_COMMENT2(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i As Integer = 2 To MyCommand.Length - 1
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    ' The logged value is the new comment, taken from MyCommand(1)
                                    ' in this batch branch and from MyCommand(3) in the API
                                    ' branch.
                                    WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Cashier, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 1, ThisFoundedUser.Autorize.Client, MyCommand(1), "")
                                    ThisFoundedUser.PersonalInfo.Comments2 = MyCommand(1)
                                End If
                            Next
                        Else
                            ' An API_Engine request needs at least four elements: key, short ID
                            ' and text after index 0. Shorter arrays fail on indexing and are
                            ' answered from the catch block.
                            Dim ThisSUBID As Long = MyCommand(2)
                            Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                            If Not IsNothing(ThisFoundedUser) Then
                                WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.CashierAPI, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 1, ThisFoundedUser.Autorize.Client, MyCommand(3), "")
                                ThisFoundedUser.PersonalInfo.Comments2 = MyCommand(3)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as Service_SET_COMMENT4, targeting the first comment field, PersonalInfo.Comments,
    ''' with log index 0.
    ''' </summary>
    Friend Sub Service_SET_COMMENT(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i As Integer = 2 To MyCommand.Length - 1
                                ' Every element from index 2 must be a valid Long. The first bad
                                ' one stops the loop, and clients already updated are not rolled
                                ' back.
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.Cashier, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 0, ThisFoundedUser.Autorize.Client, MyCommand(1), "")
                                    ThisFoundedUser.PersonalInfo.Comments = MyCommand(1)
                                End If
                            Next
                        Else
                            Dim ThisSUBID As Long = MyCommand(2)
                            Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                            If Not IsNothing(ThisFoundedUser) Then
                                ' Logged with InitiatorType.CashierAPI rather than Cashier, so API
                                ' edits can be told apart in the action log.
                                WriteActionLog(InitiatorAction.ClientSetComment, InitiatorType.CashierAPI, CIND.GUID, ThisFoundedUser.Autorize.ShortGUID, 0, ThisFoundedUser.Autorize.Client, MyCommand(3), "")
                                ThisFoundedUser.PersonalInfo.Comments = MyCommand(3)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' A direct handoff to Waiter_BG with no checks in this method, like
    ''' Service_SET_ADDRESS_PARAMS.
    ''' </summary>
    Friend Sub Service_REMOVE_FROM_BLOCK_TARIFF(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Dim ThisWB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ThisThread As New Thread(AddressOf ThisWB.Go)
            ThisThread.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub


    ''' <summary>
    ''' Clears a client's dynamic MAC through ResetDynamicMAC under EditClient permission. No text
    ''' is carried, so the non-API layout differs from the comment handlers: every element from
    ''' index 1 is a short ID. API_Engine still uses MyCommand(1) as the key and MyCommand(2) as the
    ''' single client.
    ''' </summary>
    Friend Sub Service_RESET_DYNAMIC_MAC(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' The loop starts at 1, not 2, because there is no text argument. For
                            ' {x, "15", "27"} both clients are reset. As elsewhere, a non-numeric
                            ' element ends the loop through the catch block.
                            For i As Integer = 1 To MyCommand.Length - 1
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    ' No action log is written here, unlike the comment and inform
                                    ' handlers. Any logging would happen inside ResetDynamicMAC.
                                    ResetDynamicMAC(ThisFoundedUser)
                                End If
                            Next
                        Else
                            Dim ThisSUBID As Long = MyCommand(2)
                            Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                            If Not IsNothing(ThisFoundedUser) Then
                                ResetDynamicMAC(ThisFoundedUser)
                                ' WAITER True is sent only when the client was found and
                                ' ResetDynamicMAC returned without throwing.
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors Service_RESET_DYNAMIC_MAC, but calls ResetStaticMAC, with the same argument layouts
    ''' for both terminal kinds.
    ''' </summary>
    Friend Sub Service_RESET_STATIC_MAC(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Every element from index 1 is treated as a short ID. Clients not
                            ' found are skipped.
                            For i As Integer = 1 To MyCommand.Length - 1
                                Dim ThisSUBID As Long = MyCommand(i)
                                Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                                If Not IsNothing(ThisFoundedUser) Then
                                    ResetStaticMAC(ThisFoundedUser)
                                End If
                            Next
                        Else
                            Dim ThisSUBID As Long = MyCommand(2)
                            Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                            If Not IsNothing(ThisFoundedUser) Then
                                ResetStaticMAC(ThisFoundedUser)
                                ' An exception from ResetStaticMAC skips this reply and ends up in
                                ' the catch block as WAITER_BAD instead.
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a personal speed for several clients under the PersonalPayments permission, not
    ''' EditClient. The layout is the same for every terminal kind: MyCommand(1) is a Boolean flag,
    ''' MyCommand(2) an Integer, MyCommand(3) the speed, and MyCommand(4) onward short IDs. Nothing
    ''' is sent on success and nothing is sent on a missing permission.
    ''' </summary>
    Friend Sub Service_SET_PERSONAL_SPEED(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                ' The decimal separator is swapped before the implicit String-to-Single
                ' conversion, so "2,5" and "2.5" parse alike when the two constants are "," and
                ' ".". The speed is parsed before the cashier and permission checks, so a bad
                ' value or an array shorter than four elements goes straight to the catch block.
                Dim SpeedValue As Single = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.PersonalPayments) Then
                        ' Each short ID from index 4 gets the same settings. The flag and integer
                        ' are converted again on every pass, and a non-Boolean or non-Integer
                        ' value throws on the first client found.
                        For i As Integer = 4 To MyCommand.Length - 1
                            Dim ThisSUBID As Long = MyCommand(i)
                            Dim ThisFoundedUser = FindUSRindexFromShortGUID(ThisSUBID, 0, Nothing, -1)
                            If Not IsNothing(ThisFoundedUser) Then
                                ' The cashier's GUID and InitiatorType.Cashier are passed through
                                ' so that SetPersonalSpeed can attribute the change. This is done
                                ' even for API_Engine terminals.
                                SetPersonalSpeed(ThisFoundedUser, CBool(MyCommand(1)), CInt(MyCommand(2)), SpeedValue, InitiatorType.Cashier, CIND.GUID)
                            End If
                        Next
                    End If

                End If
            End If
        Catch ex As Exception
            ' The WAITER_BAD sent here uses MyCommand(1) as its key, and in this command that
            ' element is the Boolean flag.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' A direct handoff to Waiter_BG with no checks in this method. The command array goes to the
    ''' worker thread unchanged.
    ''' </summary>
    Friend Sub Service_SET_SERVICE_PERSONAL_PLAT(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            Dim ThisWB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ThisThread As New Thread(AddressOf ThisWB.Go)
            ThisThread.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try
    End Sub


End Module
End Namespace
